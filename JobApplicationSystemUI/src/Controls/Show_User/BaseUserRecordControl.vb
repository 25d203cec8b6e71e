#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Imports System.ComponentModel
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Web.UI
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls
Imports JobApplicationSystem.UI.Controls.Show_User
#End Region

  
Namespace Controls.Show_User
  
''' <summary>
''' Read-only panel for one user record, taken from the encrypted "User" address parameter, with its
''' roles table and an edit button.
''' </summary>
Public Class BaseUserRecordControl
        Inherits BaseApplicationRecordControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

        ' To customize, override this method in UserRecordControl.vb
        Public Sub New() 

          MyBase.New()
          ' Formulas evaluated through the data layer use this control's EvaluateFormula, so they
          ' see this control's record and page.
          Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        End Sub
      
        ' To customize, override this event in UserRecordControl.vb
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        End Sub
        
        ' To customize, override this event in UserRecordControl.vb
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            AddHandler Me.DialogEditButton.Click, AddressOf Me.DialogEditButton_Click
        End Sub

        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table/grid.
        ' To customize, override this method in UserRecordControl.vb
        Public Overridable Sub LoadData() 
    ' Try to load the data from the database
    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
      ' Get the primary key of the record
      Me.DataSource = BaseUserTable.GetRecord(Me.RecordUniqueId, True)
      ' Once a record key is held in ViewState, later loads use it directly and skip the query
      ' string and the panel visibility handling.
      Return
    End If

    ' Load the data from the database
    Dim pnlInfo As System.Web.UI.WebControls.Panel
    Dim recordList As UserRecord() 
    ' This throws when the "User" address parameter is missing, so LoadData fails before the panel
    ' is touched.
    Dim wc As WhereClause = Me.CreateWhereClause()

    pnlInfo = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), System.Web.UI.WebControls.Panel)
    If Not (pnlInfo Is Nothing) Then
      ' The panel is shown first, so it only stays hidden when the lookups below find nothing.
      pnlInfo.Visible = True
    End If

    ' Setup the WHERE clause and perform the query
    If wc Is Nothing OrElse Not wc.RunQuery Then
      ' Initialize an empty record
      Me.DataSource = New UserRecord()
      If Not pnlInfo Is Nothing Then
        ' Hide the panel containing this record's controls
        pnlInfo.Visible = False
      End If
      Return
    End If

    ' Retrieve 2 records to determine whether to automatically populate the controls with values from the first record.
    recordList = BaseUserTable.GetRecords(wc, Nothing, 0, 2)

    ' With no match, DataSource keeps whatever value it already had, and only the panel is hidden.
    If recordList.Length = 0 Then
      ' No records were found and so the runQuery must be set to false.
      wc.RunQuery = false

      If Not pnlInfo Is Nothing Then
        ' Hide the panel containing this record's controls
        pnlInfo.Visible = False
      End If
      Return
    End If

    ' Set the DataSource to the first record
    Me.DataSource = BaseUserTable.GetRecord(recordList(0).GetID.ToXmlString(), True)
    
        End Sub

        ' Populates the UI controls with the values from the database.
        Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface control to the values from the database record.
    ' The binding takes place on the client during a post back, and the data which is sent back
    ' from the client is saved into the DataSource during Load/PostBackChange event processing.
    
    ' The DataBind methods will initially load values from the DataSource,
    ' a record from the database, into the user interface controls, such
    ' as text box, drop down list, date chooser etc.

    MyBase.DataBind()

    Me.ClearControlsFromSession()
    
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      ' With no record, the field setters and the roles table are left untouched.
      Return
    End If

    ' For each field, check to see if a value is specified.  If a value is specified,
    ' then format the value for display.  If no value is specified, use the default value (formatted).

    ' UI control for Email
    SetEmail
    ' UI control for EmailLabel
    SetEmailLabel
    ' UI control for Firstname
    SetFirstname
    ' UI control for FirstnameLabel
    SetFirstnameLabel
    ' UI control for Lastname
    SetLastname
    ' UI control for LastnameLabel
    SetLastnameLabel
    ' UI control for Phone
    SetPhone
    ' UI control for PhoneLabel
    SetPhoneLabel
    ' UI control for UserName0
    SetUserName0
    ' UI control for UsernameLabel
    SetUsernameLabel
    ' UI control for DialogEditButton
    SetDialogEditButton

    ' Setup the Primary Key(s)
        
    Me.IsNewRecord = True
    
    ' A record that is not yet created stays marked new and gets no RecordUniqueId.
    If Me.DataSource.IsCreated Then
      Me.IsNewRecord = False
      
      If Not Me.DataSource.GetID Is Nothing Then
        ' The key is kept in ViewState as XML. Later LoadData, GetRecord and Delete calls rely on
        ' that format.
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If

    ' Load data for each record and table UI control.
    ' Ordering is important because child controls get 
    ' their parent ids from their parent UI controls.

    ' Setup default pagination settings.
    
      Dim resetPagingCriteria as Boolean = false

        
    ' Reset the roles table if needed and register it with the page.
    
      Dim ctrlUserRoleTableControl As UserRoleTableControl

      ctrlUserRoleTableControl = CType(Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
      
      ' resetPagingCriteria is always False here, so the roles table resets only on a page
      ' refresh.
      If (resetPagingCriteria OrElse Me.Page.IsPageRefresh) Then 
        ctrlUserRoleTableControl.ResetControl
      End If

      ' Registers the roles table with the page after this record's key is set.
      Page.SetControl("UserRoleTableControl")
        End Sub
        
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetEmail()
    ' Display the value of the Email field in an UI control.

    ' Setup the UI control, Email.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailSpecified Then
        Dim text As String = Me.DataSource.Format(BaseUserTable.Email)
        
        ' A Literal writes its text as raw HTML, so record values are encoded before display. The
        ' default-value branch below is formatted only.
        text = HttpUtility.HtmlEncode(text)
        
        Me.Email.Text = text
      Else
        Me.Email.Text = BaseUserTable.Email.Format(BaseUserTable.Email.DefaultValue)
      End If

    If Me.Email.Text Is Nothing OrElse Me.Email.Text.Trim() = "" Then
      ' A non-breaking space keeps an empty field from collapsing. It is assigned after encoding,
      ' so it is rendered as markup.
      Me.Email.Text = "&nbsp;"
    End If
  End Sub

  
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetFirstname()
    ' Display the value of the Firstname field in an UI control.

    ' Setup the UI control, Firstname.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.FirstnameSpecified Then
        Dim text As String = Me.DataSource.Format(BaseUserTable.Firstname)
        
        text = HttpUtility.HtmlEncode(text)
        
        Me.Firstname.Text = text
      Else
        Me.Firstname.Text = BaseUserTable.Firstname.Format(BaseUserTable.Firstname.DefaultValue)
      End If

    If Me.Firstname.Text Is Nothing OrElse Me.Firstname.Text.Trim() = "" Then
      Me.Firstname.Text = "&nbsp;"
    End If
  End Sub

  
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetLastname()
    ' Display the value of the Lastname field in an UI control.

    ' Setup the UI control, Lastname.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.LastnameSpecified Then
        Dim text As String = Me.DataSource.Format(BaseUserTable.Lastname)
        
        text = HttpUtility.HtmlEncode(text)
        
        Me.Lastname.Text = text
      Else
        Me.Lastname.Text = BaseUserTable.Lastname.Format(BaseUserTable.Lastname.DefaultValue)
      End If

    If Me.Lastname.Text Is Nothing OrElse Me.Lastname.Text.Trim() = "" Then
      Me.Lastname.Text = "&nbsp;"
    End If
  End Sub

  
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetPhone()
    ' Display the value of the Phone field in an UI control.

    ' Setup the UI control, Phone.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhoneSpecified Then
        Dim text As String = Me.DataSource.Format(BaseUserTable.Phone)
        
        text = HttpUtility.HtmlEncode(text)
        
        Me.Phone.Text = text
      Else
        Me.Phone.Text = BaseUserTable.Phone.Format(BaseUserTable.Phone.DefaultValue)
      End If

    If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim() = "" Then
      Me.Phone.Text = "&nbsp;"
    End If
  End Sub

  
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetUserName0()
    ' Display the value of the UserName0 field in an UI control.

    ' Setup the UI control, UserName0.
      If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UserName0Specified Then
        Dim text As String = Me.DataSource.Format(BaseUserTable.UserName0)
        
        text = HttpUtility.HtmlEncode(text)
        
        Me.UserName0.Text = text
      Else
        Me.UserName0.Text = BaseUserTable.UserName0.Format(BaseUserTable.UserName0.DefaultValue)
      End If

    If Me.UserName0.Text Is Nothing OrElse Me.UserName0.Text.Trim() = "" Then
      Me.UserName0.Text = "&nbsp;"
    End If
  End Sub

  
  ' Label's set Method
  ' This method sets user interface for Label's.
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetEmailLabel()
    ' Set the user interface for EmailLabel.
  End Sub

  
  ' Label's set Method
  ' This method sets user interface for Label's.
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetFirstnameLabel()
    ' Set the user interface for FirstnameLabel.
  End Sub

  
  ' Label's set Method
  ' This method sets user interface for Label's.
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetLastnameLabel()
    ' Set the user interface for LastnameLabel.
  End Sub

  
  ' Label's set Method
  ' This method sets user interface for Label's.
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetPhoneLabel()
    ' Set the user interface for PhoneLabel.
  End Sub

  
  ' Label's set Method
  ' This method sets user interface for Label's.
  ' To customize, override this method in UserRecordControl.vb.
  Public Overridable Sub SetUsernameLabel()
    ' Set the user interface for UsernameLabel.
  End Sub

  
  ' ResetControl Method
  ' This method resets the values of the user interface.
  Public overridable Sub ResetControl()
    
  End Sub
  
    
  ' EvaluateFormula Method
  ' Evaluates the fomula in the context of the current record or the passed in record
  ' and returns the value.
  ' For a description of the syntax supported by the formula string, please see the 
  ' help document for the Formula expression. For examples of formulas, please examine
  ' the formulas defined for all the expressions that are part of this web application.
  ' Parameters:
  '   formula: This parameter specifies an expression written using a subset of Visual Basic commands.
  '      Variables can be used to refer to columns in the current table, as well as, columns
  '      in other tables. Functions such as Add(), Concat() etc. are also supported. User defined
  '      variables can be injected into the evaluator from server code.
  '   dataSourceForEvaluate: This parameter can be passed in if the formula needs values from
  '      a record. Pass in Nothing if the formula results are based only on injected variables
  '      and don't reference any variables from a record such as nextID.CurrentValue etc.
  '   format: This parameter specifies how to format the value if the caller so desires. Pass
  '      in an empty string if format is not desired.
  '   variables: Pass in a list of variable names and values that should be injected into the
  '      formula during evaluation.  NOTE: The server code referred to by the formula can access
  '      UI controls that are part of the page, however, the page designer has to submit the 
  '      those UI controls in order for it be available in the server code. One easy way to do this
  '      is to use the Page_Submitting(ByVal Sender As Object) method defined in the aspx file.
  '   includeDS: pass true if you want the formula to include the datasource record during evaluation.
  ' 
  Public overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If (e Is Nothing) Then
      e = new FormulaEvaluator(Nothing)
    End If
    ' Variables are cleared first so a reused evaluator passed in by the caller keeps none of its
    ' earlier values. After clearing, the keys added from the dictionary are unique.
    e.Variables.Clear()

    If (Not (variables) Is Nothing) Then
      Dim enumVals as IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
      Do While enumVals.MoveNext()
        e.Variables.Add(enumVals.Current.Key, enumVals.Current.Value)
      Loop
    End If

    ' With no record passed in, the formula is evaluated against this control's own DataSource.
    If (dataSourceForEvaluate Is Nothing) Then
      e.DataSource = Me.DataSource

    Else
      e.DataSource = dataSourceForEvaluate
    End If
    e.CallingControl = Me
    ' 2009_04 CR
    Dim result As Object = e.Evaluate(formula)
    ' A formula that evaluates to Nothing yields an empty string, never Nothing.
    If (result Is Nothing) Then 
      Return ""
    End If

    ' Formatting is applied only when the formula does not already call Format(), so a value is
    ' never formatted twice. For example, with format "c" the formula "Salary" is formatted here,
    ' but "Format(Salary, ""c"")" is returned as evaluated. An empty formula with a format still
    ' gets formatted.
    if (Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
    End If
    Return result.ToString()
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, true, Nothing)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As string, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As string, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, true, Nothing)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As string, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
  End Function

  Public overridable Function EvaluateFormula(ByVal formula As string) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, true, Nothing)
  End Function


  ' 2008_12_CR
  ' To customize, override this method in UserRecordControl.vb
  Public Overridable Sub RegisterPostback()
  
  End Sub
  
        
        ' Saves the data from the user interface to the record in the database.
        Public Overridable Sub SaveData()
    ' This procedure save the values from the user interface into
    ' the database. The page validation should be performed before
    ' this function is called. (i.e. when IsValid is checked)

    ' The DataSource should contain the original values before
    ' the values are loaded from the post back. This is how
    ' the Save() method can determine the changes.

    LoadData()
    
    Dim pnlInfo As System.Web.UI.WebControls.Panel
    
    pnlInfo = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRecordControlPanel"), System.Web.UI.WebControls.Panel)
    If Not IsNothing(pnlInfo) Then
      ' A hidden panel means LoadData found no record. Nothing is saved in that case, not even the
      ' roles table.
      If Not pnlInfo.Visible then
        Return
      End If
    End If
    
    ' Make sure that the DataSource is initialized.
    If IsNothing(Me.DataSource) Then
      Return
    End If
    
    ' Validate the data before saving
    Me.Validate()
            
    ' Load data from UI controls into the DataSource record 
    Me.GetUIData()
          
    ' Save in the database
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()
    End If
    
      ' 2009_03 CR
      Me.DataChanged = True
      ' Both flags are set even when nothing changed, so PreRender always reloads and rebinds
      ' after a save.
      Me.ResetData = True
        
      Dim ctrlUserRoleTableControl As UserRoleTableControl
      
      ctrlUserRoleTableControl = CType(Utils.MiscUtils.FindControlRecursively(Page, "UserRoleTableControl"), UserRoleTableControl)
      
      ' The roles table is saved after the user record, inside the same request.
      ctrlUserRoleTableControl.SaveData()
        End Sub

  ' Loads the values from the user interface controls into the database record.
  ' The page must be validated before this method is called.
  Public Overridable Sub GetUIData()

    ' Call the Get methods for each controls on the panel
    GetEmail()
    GetFirstname()
    GetLastname()
    GetPhone()
    GetUserName0()
  End Sub

    
    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Sub GetEmail()


    End Sub

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Sub GetFirstname()


    End Sub

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Sub GetLastname()


    End Sub

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Sub GetPhone()


    End Sub

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Sub GetUserName0()


    End Sub

        ' Create a where clause for the primary key of this table.
        ' This function is called by LoadData() to retrieve a single record.
        ' Override this class in the UserRecordControl class to define the where clause which 
        ' identifies the record to display in this panel.
        Public Overridable Function CreateWhereClause() As WhereClause
    
            ' Clears any table-wide filter so only the key condition below limits the lookup.
            UserTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            
            Dim keyString As String
              
            ' Add the primary key column Where clause for user-id
            keyString = Me.Page.Decrypt(Me.Page.Request.QueryString("User"))
    
            If keyString Is Nothing OrElse keyString.Trim() = "" Then
              ' The resource message has its {URL} placeholder replaced with the parameter name
              ' "User".
              Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "User"))
            End If
                      
            ' The decrypted key is kept in the session under a page-specific name.
            HttpContext.Current.Session("QueryString in Show-User") = keyString

            ' The key may be an XML KeyValue, whose UserId0 column value is extracted, or a plain
            ' column value used as it stands.
            If KeyValue.IsXmlKey(keyString) Then
            
              ' Convert the key from Xml to the Base64 Encoded String 
              Dim pkValue As KeyValue = KeyValue.XmlToKey(keyString)
          wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseUserTable.UserId0))
        Else
          wc.iAND(BaseUserTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, keyString)
    End If
            
            Return wc
        End Function
        
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
        UserTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

            ' The clause returned here has no conditions, whatever the arguments are.
            Return wc
    End Function
  

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
        ' Defaults stripHTML to False.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    ' To customize, override this method in UserRecordControl.vb
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
        'Strip HTML tags from the prefixText and resultItem variables by setting stripHTML argument to True since HTML text will make the result very difficult to read
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' Calculate the location of the prefix text and store in case we are looking for each word starting with their search string
        Dim itemStartPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim addItem As Boolean
        Dim derivedResultItem As String = ""
        Dim multiWordMatch As Boolean = False
        Dim resultAdded As Boolean = False
      
        'If (AutoTypeAheadSearch = WordsStartingWithSearchString) use the AutoTypeAheadWordSeparators to search for the prefix text within the string.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (itemStartPosition = 0) Then
            ' AutoTypeAheadWordSeparators is joined into the pattern as regex text, so it must be
            ' a valid regex fragment.
            Dim regex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex.IsMatch(resultItem) Then
                itemStartPosition = regex.Match(resultItem).Index
                multiWordMatch = True
            End If
            'If the last item was a word separator (other than a space) then we want to find the prefix but we want to show whole words until we reach the prefix.
            If itemStartPosition >= 0 AndAlso Not resultItem(itemStartPosition).ToString = " " Then
                Dim nonSpaceRegex As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If nonSpaceRegex.IsMatch(resultItem) Then
                    itemStartPosition = nonSpaceRegex.Match(resultItem).Index
                    multiWordMatch = True
                End If
            End If
        End If
        ' if autoTypeAheadSearch = WordsStartingWithSearchString then this code is only looking for the first word in the result that matches the prefixText
        ' if autoTypeAheadSearch = AnywhereInString the code is looking for the first item in the result containing the PrefixText
        ' This determines not only if a reslut is added to the resultList but also the position in the result that is displayed.
        If itemStartPosition = 0 Or multiWordMatch = True Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

            ' If (autoTypeAheadDisplayFoundText = atBeginningOfMatchedString) then we should show the prefixText at the beginning of each value and move backwords 
            ' until we reach the first value with a white space showing chars from (columnLength) number of characters 
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim sRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso sRegex.IsMatch(resultItem) Then
                    itemStartPosition = sRegex.Match(resultItem).Index
                    multiWordMatch = True
                End If
      
                ' If the text from the match to the end fits in columnLength, it is taken whole.
                ' For example, length 30, start 25 and columnLength 10 gives 5, so Substring(25)
                ' is used.
                If (Len(resultItem) - itemStartPosition) <= columnLength Then
                    If itemStartPosition = 0 Then
                        derivedResultItem = resultItem
                    Else
                        derivedResultItem = resultItem.Substring(itemStartPosition)
                    End If
                Else
                    derivedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, itemStartPosition, itemStartPosition + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                '   If the text is to be centered and we cant center it exaclty due to even spacing, simply round down.
                '   IE if the column lenght is 7 when center we want to show 3 chars before the found prefix, the found prefix and 3 chars after it.
                Dim centerColumn As Integer = CInt(columnLength / 2)
                'If the result item less than or equal to length, don't truncate it.
                If Len(resultItem) <= columnLength Then
                    derivedResultItem = resultItem
                ElseIf (itemStartPosition + Len(prefixText)) >= (Len(resultItem) - 1) OrElse (Len(resultItem) - itemStartPosition) < centerColumn Then
                    derivedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, (Len(resultItem) - 1) - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf itemStartPosition <= centerColumn Then
                    derivedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    'Set derivedResultItem to columnLength number of characters centered around the search text.
                    derivedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, itemStartPosition - centerColumn, (itemStartPosition - centerColumn) + columnLength, StringUtils.Direction.Both)
                End If
    
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then      
                'Move forward from the itemStartPosition adding characters to the derived result until we hit the columnLength 
                Dim whiteSpaceRegex As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                ' The display ends at the first whitespace after the matched text, or at the end of
                ' the item. For example, "senior software engineer" with prefix "soft" ends at 15,
                ' giving "senior software" when columnLength is at least 15.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(itemStartPosition, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), itemStartPosition + 1) Else endOfMatch = itemStartPosition + 1
                If whiteSpaceRegex.IsMatch(resultItem, endOfMatch) Then
                    'Show fully the end character at the itemStartPosition, and reset itemStartPosition to the nex start of a none whitespace
                    itemStartPosition = whiteSpaceRegex.Match(resultItem, endOfMatch).Index
                Else
                    'There is no more white space so we are at the end of the input value and want to display the prefix as the end characters of this value.
                    itemStartPosition = resultItem.Length
                End If

                'If the itemStartPosition is calculated to be longer than the item then display the whole item. This is for the situation where the found item ends with white spaces.
                If (itemStartPosition > Len(resultItem)) Then itemStartPosition = Len(resultItem)
                If itemStartPosition <= columnLength Then
                    derivedResultItem = resultItem.Substring(0, itemStartPosition)
                Else
                    ' When the end lies beyond columnLength, the window runs backwards from the
                    ' end, keeping whole words.
                    derivedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, itemStartPosition - columnLength, itemStartPosition, StringUtils.Direction.Backward)
                End If
    
            End If
            ' We want to examine the derived result for presence of prefix text and also for carriage returns that will not display well in a dropdown list
            ' Neither item should be added to the result list.
            Dim indexOfPrefixText As Integer = derivedResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            ' Trimming can cut the prefix out. Such an item is not suggested.
            If indexOfPrefixText < 0 Then
                Return False
            End If
      
            Dim crRegEx As Regex = New Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", RegexOptions.IgnoreCase)
            Dim firstCrPos As Integer = -1
            ' Cuts at the first line break after the prefix. Because the cut is at or after the
            ' prefix, indexOfPrefixText stays valid below.
            If crRegEx.IsMatch(derivedResultItem, indexOfPrefixText) Then
                firstCrPos = crRegEx.Match(derivedResultItem, indexOfPrefixText).Index
            End If

            If firstCrPos > -1 Then
                derivedResultItem = derivedResultItem.Substring(0, firstCrPos)
            End If

            Dim rcrRegEx As Regex = New Regex("(" & Chr(13) & Chr(10) & "|" & Chr(10) & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim firstRCrPos As Integer = -1
            ' Searches right to left from the prefix to find the last line break before it. The
            ' text after that break is kept, skipping 2 characters for CRLF or 1 for LF.
            If rcrRegEx.IsMatch(derivedResultItem, indexOfPrefixText) Then
                firstRCrPos = rcrRegEx.Match(derivedResultItem, indexOfPrefixText).Index
            End If
            If firstRCrPos > -1 Then
                derivedResultItem = derivedResultItem.Substring(firstRCrPos + rcrRegEx.Match(derivedResultItem, indexOfPrefixText).Length)
            End If
            ' Empty or duplicate suggestions are never added. The result is True only when this
            ' call added one.
            If Not String.IsNullOrEmpty(derivedResultItem) AndAlso Not resultList.Contains(derivedResultItem) Then
                resultList.Add(derivedResultItem)
                resultAdded = True
            End If
        End If

        Return resultAdded

    End Function


  
  ' Validates the data in the user interface controls.
  ' To add custom validation rules, modify the Validate function in
  ' the UserRecordControl class. This function is called
  ' before Save function is called by the Save button click handler.
  
  ' It is recommended that you put your custom validation code in the
  ' BaseClasses.Data.BaseRecord.Validate() method if possible so that you get
  ' early error detection before saving to the database.

  ' This function is called by the SaveData() function.
  
  Public Overridable Sub Validate()
    

    
  End Sub

  
  ' Delete the data for the associated record from the underlying database table.
  ' To customize, override this method in UserRecordControl.vb
  Public Overridable Sub Delete()
    ' A new record has no stored key, so there is nothing to delete.
    If Me.IsNewRecord Then
      Return
    End If
    
    ' RecordUniqueId must hold the XML key form written in DataBind.
    Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
    
    BaseUserTable.DeleteRecord(pkValue)
  End Sub
  
        ' To customize, override this event in UserRecordControl.vb
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            ' The PreRender event is raised before the control is rendered so that you can modify the control
            ' state before rendering.

            Try
                DbUtils.StartTransaction()
    
                ' 2009_05_CR
                Me.RegisterPostback()
                
                ' The reload runs only when no error is on the page and the page was refreshed,
                ' data changed, or a reset was requested.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load the data from the database
                    '   (1) if this is a Postback, and it is being refreshed OR
                    '   (2) there is postback event that has caused data changes OR
                    '   (3) the data must be reset
                    ' Populate the UI controls using the DataSource
                    Me.LoadData()
                    Me.DataBind()
                    
                End If
                
                
            Catch ex As Exception
                ' Errors are shown to the user as a script alert instead of being thrown.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' The transaction is always ended, even after an error.
                DbUtils.EndTransaction()
            End Try
                
        End Sub

        ' To customize, override this method in UserRecordControl.vb
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        ' To customize, override this method in UserRecordControl.vb
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub
        
        ' To customize, override this method in UserRecordControl.vb
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
                ' The value is the "True" or "False" written by SaveViewState. An empty value
                ' leaves IsNewRecord unchanged.
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        ' To customize, override this method in UserRecordControl.vb
        Protected Overrides Function SaveViewState() As Object
            
            ' Stored as text so that LoadViewState can parse it back.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            
            ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function

        ' Generate the event handling functions for button clicks

        
        ' Generate the event handling functions for events that cause postbacks. (e.g. DropDown SelectedIndexChanged)
        
    ' This method sets user interface for image button.
    ' To customize, override this method in UserRecordControl.vb.
    Public Overridable Sub SetDialogEditButton()
        ' Set the user interface for DialogEditButton.
    End Sub

    ' Event Handler for ImageButtons 
    ' To customize, override this method in UserRecordControl.vb.
    Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      ' Redirect to a page via URL redirection
      Dim url As String = "../User/Edit-User.aspx?User={PK}"
      
      If Me.Page.Request("RedirectStyle")	<> "" Then
        ' The caller's RedirectStyle is passed on to the edit page.
        url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      
      Dim validationSucceeded = True
            Dim target = ""
      Try
        DbUtils.StartTransaction
        
        ' This code evaluates expressions that are in the URL
        url = Me.ModifyRedirectUrl(url, "", True)
        url = Me.Page.ModifyRedirectUrl(url, "", True)
      Catch ex As Exception
        ' On failure, the transaction is rolled back, the page is flagged, the message is shown,
        ' and no redirect happens.
        Me.Page.RollBackTransaction(sender)
        validationSucceeded = False
        Me.Page.ErrorOnPage = True
        
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
      If (validationSucceeded) Then
        

        ' Navigate to the url
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(url)
      End If
    
    End Sub

    ' End of Generate the event handling functions.
        
      #Region "Section for Aspx Server Calls"
    
    #End Region
        
    Public overridable Property PreviousUIData As Hashtable = New Hashtable()

    ' The properties contain the interface to the user interface.
    ' The values are stored in the ViewState. The Set assessor should enclose
    ' the value in single quotes.

    ' If this UI is to be used as a SEARCH interface, then the getter property
    ' should return Nothing so that the UI is initialized with default values.
    Public Property RecordUniqueId() As String
        Get
            ' ViewState key for this control. It survives postbacks, unlike DataSource.
            Return CType(ViewState("BaseUserRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseUserRecordControl_Rec") = value
        End Set
    End Property

    ' Cache for the DataSource
    ' NOTE: the DataSource should be accessed only from databound methods.
    Public Shadows Property DataSource() As UserRecord
        Get
          
          ' Exposes the base data source typed as a UserRecord.
          return CType(Me._DataSource, UserRecord)
        End Get
        Set(ByVal Value As UserRecord) 
          Me._DataSource = value
        End Set
    End Property

        
    Public Overridable Property CheckSum() As String
        Set(ByVal Value As string)
            Me._checkSum = Value
        End Set
        Get
            Return Me._checkSum
        End Get
    End Property
    Private _checkSum As string
    
    
'   The following variables are used for pagination on the search table
#Region "Pagination Variables"

    ' cache for the hidden total pages value
    Public Property TotalPages() As Integer
        Get
            return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = Value
        End Set
    End Property
    Private _TotalPages As Integer

    ' cache for the hidden page index value
    Public Property PageIndex() As Integer  
        Get
            return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = Value
        End Set
    End Property
    Private _PageIndex As Integer

    ' cache for the hidden page size value
    Public Property PageSize() As Integer  
        Get
            return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = Value
        End Set
    End Property
    Private _PageSize As Integer
    
    ' cache the total number of records 
    Public Property TotalRecords() As Integer  
        Get
            return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            
            If PageSize > 0 Then
                ' Uses floating division rounded up. For example, 45 records at page size 10 gives
                ' 5 pages. A page size of 0 leaves TotalPages unchanged.
                TotalPages = CInt(Math.Ceiling(value / PageSize))
            End If
            
            _TotalRecords = Value
        End Set
    End Property
    Private _TotalRecords As Integer
    
    Public Property DisplayLastPage() As Boolean

        Set(ByVal Value As Boolean)
            Me._DisplayLastPage = Value
        End Set
        Get
            Return Me._DisplayLastPage
        End Get

    End Property
    Private _DisplayLastPage As Boolean
#End Region
        
#Region "Helper Functions"
            
    ' Returns the correct ImageButton instance in cases where it cannot be referred to directly
    ' by the instance name. This occurs when a column is added to multiple reports but doesn't 
    ' have the same name in the database.  An example is the CreatedBy column in the Orders table.
    
    Public ReadOnly Property DialogEditButton() As System.Web.UI.WebControls.ImageButton
        Get
              

              ' Searched for on every access. Returns Nothing when no such control exists.
              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), System.Web.UI.WebControls.ImageButton)
        
        End Get
    End Property
    
    ' UI Web Controls   
    
    Public ReadOnly Property Email() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Email"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property EmailLabel() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailLabel"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property Firstname() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Firstname"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property FirstnameLabel() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property Lastname() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Lastname"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property LastnameLabel() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "LastnameLabel"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property UserName0() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UserName0"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    
    Public ReadOnly Property UsernameLabel() As System.Web.UI.WebControls.Literal
        Get
              

              Return CType(Utils.MiscUtils.FindControlRecursively(Me, "UsernameLabel"), System.Web.UI.WebControls.Literal)
        
        End Get
    End Property
    

    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      ' Placeholders are evaluated by the page, with this control as context.
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As UserRecord = Nothing
      
      Try
        ' Errors from GetRecord are ignored. A missing record only matters when the address holds
        ' a "{" placeholder.
        rec = Me.GetRecord()
      Catch
      End Try
           
      ' An address without placeholders proceeds with no record.
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      
      End If
    
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As UserRecord = Nothing
      
      Try
        rec = Me.GetRecord()
      Catch
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      
         ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      
      End If
      if (includeSession)
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      else
        ' False is passed through so that session values are left out.
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      end if
    End Function
    
    ''' <summary>
    ''' Returns the loaded DataSource, or else loads the record by its ViewState key. With neither,
    ''' it throws a localized error.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRecord
      If Not (Me.DataSource Is Nothing) Then
        Return Me.DataSource
      End If
      
      If Not (Me.RecordUniqueId Is Nothing) Then
        Return BaseUserTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function
    
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        ' Typed access to the application page, which supplies Decrypt, resources and redirect
        ' helpers.
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property
    
#End Region
    
End Class
  
End Namespace
