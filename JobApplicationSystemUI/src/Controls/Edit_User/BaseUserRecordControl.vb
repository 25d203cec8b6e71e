#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports BaseClasses.Web.UI.WebControls
Imports JobApplicationSystem

#End Region

Namespace Controls.Edit_User
  
Public Class BaseUserRecordControl
        Inherits BaseApplicationRecordControl

    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Page Event Handlers"

    '-----------------------------------------------------------------
    ' Init the record and table controls. 
    '
    ' Instantiate event handlers for all events that have been
    ' defined on the page.
    '-----------------------------------------------------------------
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
      
    End Sub
    
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
      
      AddHandler Email.TextChanged, AddressOf Email_TextChanged
    
      AddHandler Firstname.TextChanged, AddressOf Firstname_TextChanged
    
      AddHandler Lastname.TextChanged, AddressOf Lastname_TextChanged
    
      AddHandler Password.TextChanged, AddressOf Password_TextChanged
    
      AddHandler Phone.TextChanged, AddressOf Phone_TextChanged
    
      AddHandler UserName0.TextChanged, AddressOf UserName0_TextChanged
    
    End Sub

    Public Overridable Sub LoadData()
      ' Load the data from the database into an record object. 
      ' The load logic depends on the parameters that were passed in the query string.
      
      ' There are four options:
      ' a) Primary Key values on the query string 
      ' b) Where clause on the query string
      ' c) No parameters are on the query string - Display the last record
      ' d) No parameters and IsNewRecord - Display a new record
      
      If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        Me.DataSource = BaseUserTable.GetRecord(Me.RecordUniqueId, True)
        Return 
      End If
      
      ' Create a where clause for the primary table based on the parameters on the query string
      Dim wc As WhereClause = Me.CreateWhereClause()
      
      Dim recCtl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), Panel)
      
      If recCtl IsNot Nothing Then
        recCtl.Visible = True
      End If
      
      If wc Is Nothing OrElse Not wc.RunQuery Then

        Me.DataSource = New UserRecord()
        If recCtl IsNot Nothing Then 
          recCtl.Visible = False
        End If

      Else
        ' Get the records based on the where clause
        Dim recordList() As UserRecord = BaseUserTable.GetRecords(wc, Nothing, 0, 2)

        If recordList.Length = 0 Then
          wc.RunQuery = False
          If recCtl IsNot Nothing Then 
            recCtl.Visible = False
          End If
        Else  
          ' Set the DataSource so the panel can display values.
          Me.DataSource = BaseUserTable.GetRecord(recordList(0).GetID.ToXmlString, True)
        End If

      End If
    End Sub
    
    Public Overrides Sub DataBind() 
        MyBase.DataBind()
    
      ' Clear the control on the panel if it is not on the query string.
      Me.ClearControlsFromSession()

      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        Return 
      End If

      ' Bind data to the User record control.  
      SetEmail()
      SetEmailLabel()
      SetFirstname()
      SetFirstnameLabel()
      SetLastname()
      SetLastnameLabel()
      SetPassword()
      SetPasswordLabel()
      SetPhone()
      SetPhoneLabel()
      SetUserName0()
      SetUsernameLabel()
      
      ' Setup new record
      Me.IsNewRecord = True
      
      ' store the record id for this record in viewstate
      If Me.DataSource.IsCreated Then  
        Me.IsNewRecord = False
          
        If Me.DataSource.GetID IsNot Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
        End If
      End If
      
      Dim ctl As UserRoleTableControl 

      Dim inSearch As Boolean = False

      ctl = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
      If inSearch OrElse Me.Page.IsPageRefresh Then
        ctl.ResetControl()
      End If

      Me.Page.SetControl("UserRoleTableControl")
    End Sub
    
    Public Overridable Sub SetEmail()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmailSpecified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Email)
        Me.Email.Text = formattedValue     
      Else
        Me.Email.Text =UserTable.Email.Format(UserTable.Email.DefaultValue)
      
      End If
      AddHandler Me.Email.TextChanged, AddressOf Email_TextChanged

    End Sub
    Public Overridable Sub SetFirstname()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FirstnameSpecified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Firstname)
        Me.Firstname.Text = formattedValue     
      Else
        Me.Firstname.Text =UserTable.Firstname.Format(UserTable.Firstname.DefaultValue)
      
      End If
      AddHandler Me.Firstname.TextChanged, AddressOf Firstname_TextChanged

    End Sub
    Public Overridable Sub SetLastname()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.LastnameSpecified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Lastname)
        Me.Lastname.Text = formattedValue     
      Else
        Me.Lastname.Text =UserTable.Lastname.Format(UserTable.Lastname.DefaultValue)
      
      End If
      AddHandler Me.Lastname.TextChanged, AddressOf Lastname_TextChanged

    End Sub
    Public Overridable Sub SetPassword()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PasswordSpecified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Password)
        Me.Password.Text = formattedValue     
      Else
        Me.Password.Text =UserTable.Password.Format(UserTable.Password.DefaultValue)
      
      End If
      AddHandler Me.Password.TextChanged, AddressOf Password_TextChanged

    End Sub
    Public Overridable Sub SetPhone()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhoneSpecified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Phone)
        Me.Phone.Text = formattedValue     
      Else
        Me.Phone.Text =UserTable.Phone.Format(UserTable.Phone.DefaultValue)
      
      End If
      AddHandler Me.Phone.TextChanged, AddressOf Phone_TextChanged

    End Sub
    Public Overridable Sub SetUserName0()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserName0Specified Then       
        Dim formattedValue As String = Me.DataSource.Format(UserTable.UserName0)
        Me.UserName0.Text = formattedValue     
      Else
        Me.UserName0.Text =UserTable.UserName0.Format(UserTable.UserName0.DefaultValue)
      
      End If
      AddHandler Me.UserName0.TextChanged, AddressOf UserName0_TextChanged

    End Sub
       
    Public Overridable Sub SetEmailLabel()

    End Sub
    Public Overridable Sub SetFirstnameLabel()

    End Sub
    Public Overridable Sub SetLastnameLabel()

    End Sub
    Public Overridable Sub SetPasswordLabel()

    End Sub
    Public Overridable Sub SetPhoneLabel()

    End Sub
    Public Overridable Sub SetUsernameLabel()

    End Sub

    Public Overridable Sub ResetControl()
    End Sub
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
      ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String 

      If e Is Nothing Then e = New FormulaEvaluator()

      e.Variables.Clear()
      If variables IsNot Nothing Then
        For Each kvp As KeyValuePair(Of String, Object) in variables
          e.Variables.Add(kvp.Key, kvp.Value)
        Next
      End If 

      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If

      e.CallingControl = Me
      Dim retVal As Object = e.Evaluate(formula)
      If retVal Is Nothing Then
        Return ""
      End If
        
      If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retVal, format)
        End If
      End If
      Return retVal.ToString()
    End Function
      
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
      ByVal includeDS As Boolean) As String 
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
      
      

    Public Overridable Sub RegisterPostback()
        'put postback code in here
    End Sub

    Public Overridable Sub SaveData()
      ' 1. Load the existing record from the database. Since we save the record and not the 
      '    table only the modified fields are updated in the database.
      Me.LoadData()
      
      Dim recCtl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), Panel)
      
      If Not IsNothing(recCtl) AndAlso Not recCtl.Visible Then
        ' Return if there is no data to save. Only the key fields are visible and the rest of the
        ' data is not visible and hence one cannot update the record. Return without doing anything.
        Return
      End If
      
      If IsNothing(Me.DataSource) Then
        Return 
      End If

      ' 2. Validate the data.  (Put custom validation code in Validate 
      '    or in ValidateData function in the subclass.)
      Me.Validate()

      ' 3. Set the values in the record with data from UI controls.  (Insert custom code to
      '    set the values in the record from the UI controls, first.)
      Me.GetUIData()

      ' 4.  Save in the database.  
      ' We should not save the record if the data did not change. This will save a database hit
      ' and avoid triggering any database triggers.
      If Me.DataSource.IsAnyValueChanged Then 
        ' Save the record and commit changes to the database
        Me.DataSource.Save()
      End If
      
      ' Setting the DataChanged to True results in the page being refreshed with
      ' the most recent data from the database.  This happens in PreRender event
      ' based on the current sort, search and filter criteria.
      Me.DataChanged = True 
      Me.ResetData = True 
      
      Dim ctl As UserRoleTableControl 

      ctl = DirectCast(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
      ctl.SaveData()

      
    End Sub
    
    Public Overridable Sub GetUIData()
      Me.GetEmail()
      Me.GetFirstname()
      Me.GetLastname()
      Me.GetPassword()
      Me.GetPhone()
      Me.GetUserName0()
    
    End Sub
    Public Overridable Sub GetEmail()
      Me.DataSource.Parse(Me.Email.Text, UserTable.Email)
    End Sub
    Public Overridable Sub GetFirstname()
      Me.DataSource.Parse(Me.Firstname.Text, UserTable.Firstname)
    End Sub
    Public Overridable Sub GetLastname()
      Me.DataSource.Parse(Me.Lastname.Text, UserTable.Lastname)
    End Sub
    Public Overridable Sub GetPassword()
      ' Only Parse not null values from Password which
      ' is useful when some other event sets the value of 
      ' the Password widget without user input.
      If Password.TextMode <> TextBoxMode.Password OrelSE Me.Password.Text.Trim <> "" Then
        Dim formattedValue As String = Me.DataSource.Format(UserTable.Password)
        If Me.Password.Text.Trim <> formattedValue then
          Me.DataSource.Parse(Me.Password.Text, UserTable.Password)
        End If
      End If
    End Sub
    Public Overridable Sub GetPhone()
      Me.DataSource.Parse(Me.Phone.Text, UserTable.Phone)
    End Sub
    Public Overridable Sub GetUserName0()
      Me.DataSource.Parse(Me.UserName0.Text, UserTable.UserName0)
    End Sub
    
    Public Overridable Function CreateWhereClause() As WhereClause 
    
      ' 1. Setup the static list of supported joins.
     
      Dim hasDynamicJoin As Boolean = False 
      
      Dim whereClauseAddedForShareRecordInSearch As Boolean = false
         
      ' Make sure default filters do not get applied when filtering by URL parameters
      UserTable.Instance.InnerFilter = Nothing
      ' 2. Setup the where clause based on URL parameters.

      Dim wc As New WhereClause()

      Dim User_User_qs As String = Me.Page.Decrypt(Me.Page.Request.QueryString("User"))
      If User_User_qs Is Nothing OrElse User_User_qs.Trim = "" Then
        ' Throw an error if there user did not inlude the record Id.
        Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "User"))
      End If

      ' save the value of User to session since the passed in value might be encrypted and encryption
      ' is not consistent. It could change for a postback.
      System.Web.HttpContext.Current.Session("QueryString in Edit-User") = User_User_qs
      
      If KeyValue.IsXmlKey(User_User_qs) Then

        Dim User_User As KeyValue = KeyValue.XmlToKey(User_User_qs)
        wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, User_User.GetColumnValueString(UserTable.UserId0))
      Else
        wc.iAND(UserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, User_User_qs)
      End If
    
      Return wc
    End Function
    
    Public Overridable Function CreateWhereClause(ByVal searchText As String, 
                                                  ByVal fromSearchControl As String,
                                                  ByVal AutoTypeAheadSearch As String, 
                                                  ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      ' Make sure default filters do not get applied when filtering by URL parameters
      UserTable.Instance.InnerFilter = Nothing

      ' 1. Setup the static list of supported joins.
      Dim hasDynamicJoin As Boolean = false   

      ' 2. Setup the structure of the where clause based on URL parameters and supported joins.
      Dim wc As New WhereClause()
      Dim whereClauseAddedForShareRecordInSearch As Boolean = false
      Dim pageAppRelativePath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)


      Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, 
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, 
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, 
                                                  ByVal resultList As System.Collections.ArrayList) As Boolean 
      Return Me.FormatSuggestions(prefixText, resultItem, 
                                  columnLength, AutoTypeAheadDisplayFoundText, 
                                  autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
                                  
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, 
                                                  ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, 
                                                  ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, 
                                                  ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean 
      If stripHTML Then
        prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
      End If
      
      Dim matchedIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
      Dim resultSubstr As String = ""

      Dim isPatternMatch As Boolean = False
      Dim isMatchFound As Boolean = False

      If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And matchedIndex <> 0 Then
        ' The text found could also be in the middle of some word as Excellence could be found by searching on "cell". 
        ' If this is not the expectation and the
        ' criteria is to find the prefixText as a new word, check if the string contains a blank before the found string.
        Dim patternNotBeginningOfString As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        
        If patternNotBeginningOfString.IsMatch(resultItem) Then
          matchedIndex = patternNotBeginningOfString.Match(resultItem).Index
          ' is this a match or a mismatch
          isPatternMatch = True
        End If
                    
        ' This condition prevents a match if we are looping to add next words and the next word does not match with 
        ' the prefix and if the prefix is found somewhere in the string. 
        If matchedIndex >= 0 AndAlso resultItem(matchedIndex).ToString() <> " " Then
          Dim patternEndsWithSeparator As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
          If patternEndsWithSeparator.IsMatch(resultItem) Then
            matchedIndex = patternEndsWithSeparator.Match(resultItem).Index
            ' is this a match or a mismatch
            isPatternMatch = True
          End If
        End If
      End If

      If (matchedIndex = 0) Or isPatternMatch Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
          ' Check if the string contains a blank before the found string. If true, 
          ' we have assumed that we have to go to the begining of the word
          Dim patternStartsWithWord As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        
          If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso patternStartsWithWord.IsMatch(resultItem) Then
            matchedIndex = patternStartsWithWord.Match(resultItem).Index
            isPatternMatch = true
          End If
                    
          ' Get the substring at the matched index starting from the beginning of the word 
          ' and check if it fits the column length. No more processing is required if the 
          ' length after the matched index is less than the column length.
          If (Len(resultItem) - matchedIndex) <= columnLength Then
            If matchedIndex = 0 Then
              resultSubstr = resultItem
            Else
              resultSubstr = resultItem.Substring(matchedIndex)
            End If
          Else
            resultSubstr = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex, matchedIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
          End If
                    
        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
          ' Get the substring at the matched index starting from the beginning of the word 
          ' and check if it fits the column length. No more processing is required if the 
          ' length of the substring is less than the column length. If not then the substring is 
          ' calculated so that the matched string is in the middle of the substring. Irrespective 
          ' of which direction the AutoTypeAhead is searched, the substring start at the beginning 
          ' of the matched word.
          
          Dim numberOfletters As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then
            resultSubstr = resultItem
          Else
            ' If the matched string is the begining of the string or in the end of the string, 
            ' take the extra letters and add it in the front or the end
            If matchedIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - matchedIndex < numberOfletters Then
              resultSubstr = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
            Else
              If matchedIndex <= numberOfletters Then
                resultSubstr = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
              Else
                resultSubstr = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex - numberOfletters, matchedIndex - numberOfletters + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
              End If
            End If
          End If
                    
        ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          Dim patternEndsWithWord As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        
          ' Get the substring from the beginning of the string till a point which happens to be the end of the 
          ' first word that includes the matched index. If the length after the found substring is less than the
          ' column length, no more processing is required.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchedIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchedIndex + 1) Else endOfMatch = matchedIndex + 1
          If patternEndsWithWord.IsMatch(resultItem, endOfMatch) Then
            matchedIndex = patternEndsWithWord.Match(resultItem, endOfMatch).Index
          Else
            matchedIndex = resultItem.Length
          End If
          If matchedIndex > Len(resultItem) Then
            matchedIndex = Len(resultItem)
          End If
                         
          If matchedIndex <= columnLength Then
            resultSubstr = resultItem.Substring(0, matchedIndex)
          Else
            resultSubstr = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchedIndex - columnLength, matchedIndex, BaseClasses.Utils.StringUtils.Direction.Backward)
          End If
        End If
        
        ' Do the prefix text check only for a substring of the column length
        Dim prefixTextIndex As Integer = resultSubstr.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
        If prefixTextIndex < 0 Then
          Return False
        End If
                        
        ' Line break (CrLf or just Lf) and trim result
        Dim patternLeftNewLine As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim resultLeftLineBreakIndex As Integer = -1
        If patternLeftNewLine.IsMatch(resultSubstr, prefixTextIndex) Then
          resultLeftLineBreakIndex = patternLeftNewLine.Match(resultSubstr, prefixTextIndex).Index
        End If
        If resultLeftLineBreakIndex > -1 Then
          resultSubstr = resultSubstr.Substring(0, resultLeftLineBreakIndex)
        End If
  
        Dim patternRightNewLine As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
        Dim resultRightLineBreakIndex As Integer = -1
        If patternRightNewLine.IsMatch(resultSubstr, prefixTextIndex) Then
          resultRightLineBreakIndex = patternRightNewLine.Match(resultSubstr, prefixTextIndex).Index
        End If
        If resultRightLineBreakIndex > -1 Then
          resultSubstr = resultSubstr.Substring(resultRightLineBreakIndex + patternRightNewLine.Match(resultSubstr, prefixTextIndex).Length)
        End If
  
        If Not String.IsNullOrEmpty(resultSubstr) AndAlso Not resultList.Contains(resultSubstr) Then
          resultList.Add(resultSubstr)
          isMatchFound = True
        End If
      End If
      Return isMatchFound
    End Function

    Public Overridable Sub Validate()
      ' Page developers can override this method in the page class 
      ' to add custom validation for a record.
    End Sub
    
    Public Overridable Sub Delete()
      If Me.IsNewRecord Then Return 
      
      Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
      BaseUserTable.DeleteRecord(pkValue)
    End Sub
    
#End Region

#Region "Event Handlers"

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
      Try
        BaseClasses.Utils.DbUtils.StartTransaction
        Me.RegisterPostback()

        ' Read data from database. Returns an object of data if available.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrELSE Me.DataChanged OrElse Me.ResetData) Then
          
          Me.LoadData()
          Me.DataBind()        
          
        End If
      Catch ex As Exception
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        BaseClasses.Utils.DbUtils.EndTransaction
      End Try
    End Sub

    Protected Overridable Sub Email_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub Firstname_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub Lastname_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub Password_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub Phone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

    Protected Overridable Sub UserName0_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    End Sub

#End Region

    ' Get methods to access the UI Controls

#Region "Helper Properties"
    
    Public Shadows ReadOnly Property Page() as BaseApplicationPage
      Get
        Return DirectCast(MyBase.Page, BaseApplicationPage)  
      End Get 
    End Property
    
#End Region
    
#Region "Methods"
    
     Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

      ' Save filter controls to values to session.

    End Sub
    
    
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

      ' Clear filter controls values from the session.
    End Sub


    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)                                                                      

      Dim isNewRecord As String = CStr(ViewState("IsNewRecord"))
      If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If

      Dim myCheckSum As String = CStr(ViewState("CheckSum"))
      If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
        Me.CheckSum = myCheckSum
      End If
              
    End Sub

    Protected Overrides Function SaveViewState() As Object
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState
    End Function

#End Region

#Region "Public Properties"
    
    Public Overridable Property PreviousUIData As Hashtable = New Hashtable()

    Public Property RecordUniqueId() As String
      Get
        
        Return CStr(ViewState("BaseUserRecordControl_Rec"))
        
      End Get
      Set(ByVal value As String)
        ViewState("BaseUserRecordControl_Rec") = value
      End Set
    End Property
    
    Public Property DataSource() As UserRecord
      Get
        Return DirectCast(Me._DataSource, UserRecord)
      End Get
      Set(ByVal value As UserRecord)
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
    
#End Region

#Region "Properties"
        ' Paging properties used to page through pages in 
        ' Search page.
    
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(ByVal Value As Integer)
        Me._TotalPages = Value
      End Set
    End Property
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(ByVal Value As Integer)
        Me._PageIndex = Value
      End Set
    End Property
    Private _PageIndex As Integer

    Public Property PageSize() As Integer
      Get
        Return Me._PageSize
      End Get
      Set(ByVal Value As Integer)
        Me._PageSize = Value
      End Set
    End Property
    Private _PageSize As Integer

    Public Property TotalRecords() As Integer
      Get
        Return Me._TotalRecords
      End Get
      Set(ByVal Value As Integer)
        If Me.PageSize > 0 Then
          Me.TotalPages = CInt(Math.Ceiling(CDbl(Value) / CDbl(Me.PageSize)))
        End If
        Me._TotalRecords = Value
      End Set
    End Property
    Private _TotalRecords As Integer
    
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(ByVal Value As Boolean)
        Me._DisplayLastPage = value
      End Set
    End Property
    Private _DisplayLastPage As Boolean    
#End Region    

#Region "Control Properties"

    Public ReadOnly Property Email() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Email"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property EmailLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    Public ReadOnly Property Firstname() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Firstname"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property FirstnameLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    Public ReadOnly Property Lastname() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Lastname"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property LastnameLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastnameLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    Public ReadOnly Property Password() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Password"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property PasswordLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PasswordLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    Public ReadOnly Property Phone() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Phone"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property PhoneLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

    
    Public ReadOnly Property Title() As Global.System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Global.System.Web.UI.WebControls.Literal)
        End Get
    End Property

    
    Public ReadOnly Property UserName0() As TextBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserName0"), TextBox)
      End Get
    End Property
    
    Public ReadOnly Property UsernameLabel() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UsernameLabel"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property

#End Region

#Region "Base Classes depend on these"

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
     
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String 
      Dim rec As UserRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch    
        ' In case there is no record available catch exception and work with rec = nothing.
        ' Usually when GetRecord has no record available it throws exception.
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String 
      Dim rec As UserRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch    
        ' In case there is no record available catch exception and work with rec = nothing.
        ' Usually when GetRecord has no record available it throws exception.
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

    Public Overridable Function GetRecord() As UserRecord
      If Not Me.DataSource Is Nothing Then
        Return Me.DataSource
      End If

      If Me.RecordUniqueId IsNot Nothing Then
        Return BaseUserTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function
    
#End Region

End Class
  
End Namespace
