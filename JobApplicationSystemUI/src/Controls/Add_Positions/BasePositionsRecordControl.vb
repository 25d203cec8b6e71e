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
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI
Imports System.Text.RegularExpressions

#End Region

  
Namespace Controls.Add_Positions

  
''' <summary>
''' Record control for one Positions row. It loads the row by stored key or query string, binds the
''' title and photo fields, and saves them together with the job openings table.
''' </summary>
Public Class BasePositionsRecordControl
        Inherits BaseApplicationRecordControl

#Region "Event Handlers"

        ' ** Event Handler region is for event handlers, startup code and shutdown code
        
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        
        ' ** Control Initialization 
        ' ** Use Init and Load event handlers only. 
        ' ** Name of handler (convention): Controlname_Init and Controlname_Load 
        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
          
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        
            ' Setting the event handlers.
            AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
          
        End Sub
        
#End Region

#Region "Control Methods"

        ' ** Control Methods region is for methods (functions and subs) of the control
        
        Public Overridable Sub LoadData() 
            ' Load the record from the database based on RecordUniqueId
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                ' Once DataBind has stored a key, every later load uses it and ignores the query
                ' string.
                DataSource = BasePositionsTable.GetRecord(RecordUniqueId, True)
                Exit Sub
            End If
                     
            Dim wc As WhereClause = CreateWhereClause()

            If wc Is Nothing OrElse wc.RunQuery = False Then
                ' Initialize an empty record
                DataSource = New PositionsRecord()
            Else
                ' Load the record based on the where clause   
                Dim recList As PositionsRecord() = BasePositionsTable.GetRecords(wc, Nothing, 0, 2)
                
                ' When nothing matches, DataSource is left as it was. It may stay Nothing, and
                ' then DataBind binds no fields.
                If recList.Length = 0 Then
                    wc.RunQuery = False
                    Exit Sub
                End If
                
                ' Only the first returned record is used.
                DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), PositionsRecord)
            End If         
                  
        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls
            ' to columns of the data table.
            
            MyBase.DataBind()
            
            ClearControlsFromSession()
            
            ' Make sure that the DataSource is initialized.
            If DataSource Is Nothing Then
                Exit Sub
            End If
            
            SetPhotoLabel()
            SetTitle()
            SetTitleLabel()
            
            ' Set RecordUniqueId for this record so it can be used if the user invokes Delete.
            IsNewRecord = True
            ' Only a record that already exists gets a RecordUniqueId. A new record keeps
            ' IsNewRecord True, so Delete does nothing for it.
            If DataSource.IsCreated Then
                IsNewRecord = False
                
                If DataSource.GetID() IsNot Nothing Then
                    RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If
            
            Dim ctl As JobOpeningsTableControl
            ' bInitialLoad stays False, so only a page refresh resets the job openings table.
            Dim bInitialLoad As Boolean = False
        
            ' The page must contain a JobOpeningsTableControl with this ID. Otherwise ctl is
            ' Nothing and ResetControl fails.
            ctl = CType(MiscUtils.FindControlRecursively(Page, "JobOpeningsTableControl"), JobOpeningsTableControl)
            
            If bInitialLoad OrElse Page.IsPageRefresh Then
                ctl.ResetControl()
            End If
            
            Page.SetControl("JobOpeningsTableControl")
            

        End Sub

        Overridable Sub SetTitle()
        
                
            ' When Title0 has no value, the column's formatted default is shown instead of an
            ' empty box.
            If DataSource IsNot Nothing AndAlso CType(DataSource, PositionsRecord).Title0Specified Then
                
                Dim formattedValue As String = DataSource.Format(PositionsTable.Title0)
            
                Title.Text = formattedValue
            
            Else
                Title.Text = PositionsTable.Title0.Format(PositionsTable.Title0.DefaultValue)
            End If
            
            ' Setting the event handlers.
            AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
            
        End Sub
        
        Overridable Sub SetPhotoLabel()
        
            
            
        End Sub
        
        Overridable Sub SetTitleLabel()
        
            
            
        End Sub
        
        
   
        Overridable Sub ResetControl()
            
        End Sub
        
        
   
        ''' <summary>
        ''' Evaluates a formula against dataSourceForEvaluate, or against this control's record when
        ''' that is Nothing. Any variables already in a supplied evaluator are cleared first. A
        ''' Nothing result becomes "".
        ''' </summary>
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
                          ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
                          
            If e Is nothing
                e = New FormulaEvaluator(Nothing)
            End If
                          
            e.Variables.Clear()
            If variables IsNot Nothing Then
                For Each item as keyValuePair(Of String, Object) in variables
                    e.Variables.Add(item.Key, item.Value)
                Next
            End If
            
            If dataSourceForEvaluate Is Nothing Then
            e.DataSource = DataSource
            Else
            	e.DataSource = dataSourceForEvaluate
            End If
            
            e.CallingControl = Me
            Dim val As Object
            val = e.Evaluate(formula)
            If val Is Nothing Then
                Return ""
            End If
            
            ' here we have to do special casing for various datatypes
            If String.IsNullOrEmpty(format) = false Then
            
              ' for float, double, currency we call the NumberToString() method...
              If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return Data.BaseFormulaUtilsGEN.Format(val, format)
              End If
            End If
                
            
            Return val.ToString()
            
        End Function
        
        ''' <summary>
        ''' The shorter overloads pass includeDS True and a Nothing evaluator unless told otherwise.
        ''' </summary>
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
                          ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, nothing)
        End Function
        
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
                          ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, nothing)
        End Function
        
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
                          ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, nothing)
        End Function
        
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
                          ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, nothing)
        End Function
        
        Overridable Function EvaluateFormula _
            (ByVal formula As String, ByVal includeDS As Boolean) As String
            return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, nothing)
        End Function

        Overridable Function EvaluateFormula _
            (ByVal formula As String) As String
            return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, nothing)
        End Function
        

        Overridable Sub RegisterPostback()
            
        
        End Sub

        ''' <summary>
        ''' The record is reloaded first so the page values are applied on top of the stored record.
        ''' LoadData must produce a DataSource here, or DataSource.IsAnyValueChanged fails.
        ''' </summary>
        Overridable Sub SaveData()
            ' Load the current record before applying the changes.
            LoadData()

            ' Makes sure that the page as all the latest changes incase 
            ' it is loaded in different tab
            Validate()

            ' Read data from the page controls into the database record buffer
            GetUIData()
            
            ' Save data from the record buffer to the database.
            
            If DataSource.IsAnyValueChanged
                ' This runs only when a value differs, so an unchanged form writes nothing.
                DataSource.Save()
            End If
        
            
            ' These flags make Control_PreRender reload and rebind the record after the save.
            DataChanged = True
            ResetData = True
            
        
            Dim ctl As JobOpeningsTableControl
            ' Save data for JobOpeningsTableControl
            ctl = CType(MiscUtils.FindControlRecursively(Page, "JobOpeningsTableControl"), JobOpeningsTableControl)
            ' The job openings table saves after the position record has been saved. A control
            ' with this ID and type must exist on the page.
            ctl.SaveData()
              
            
        End Sub
        
        Overridable Sub GetUIData()
        
        
            GetPhoto()
        
            GetTitle()  
        
            
        End Sub

        Overridable Sub GetPhoto()
              
            ' The stored photo is replaced only when a named, non-empty file was posted.
            ' Submitting without a file keeps the existing image.
            If Photo.PostedFile IsNot Nothing AndAlso Photo.PostedFile.FileName.Length > 0 AndAlso Photo.PostedFile.ContentLength > 0 
                DataSource.Parse(MiscUtils.GetFileContent(Photo.PostedFile), PositionsTable.Photo)
            End If

        
        End Sub
        
        Overridable Sub GetTitle()
        
            ' The title is always parsed, so an empty text box is written to the record.
            DataSource.Parse(Title.Text, PositionsTable.Title0)
        
            
        End Sub
      
            
        ''' <summary>
        ''' Builds the filter for one position from the encrypted "Positions" query string value. It
        ''' returns Nothing when the value is missing or decrypts to blank, and LoadData then starts
        ''' a new record.
        ''' </summary>
        Overridable Function CreateWhereClause() As WhereClause
        
            ' Instance is shared. Clearing InnerFilter keeps a filter set elsewhere from narrowing
            ' this lookup.
            PositionsTable.Instance.InnerFilter = Nothing
        
            Dim wc As WhereClause = New WhereClause()
            
            Dim qs As String = Me.Page.Request.QueryString("Positions")
        
        
            If qs Is Nothing OrElse qs.Trim = "" Then
                Return Nothing
            End If
            
            qs = Page.Decrypt(qs)
        
            If qs Is Nothing OrElse qs.Trim = "" Then
                Return Nothing
            End If
            
            HttpContext.Current.Session("QueryString in Add-Positions") = qs
            
            ' An XML key contributes only its ID0 part. Any other decrypted value is compared to
            ' ID0 as it is.
            If BaseClasses.Data.KeyValue.IsXmlKey(qs) Then
                ' Get the key from the Query String and load the control's record.
                Dim key As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(qs)
                
                
                ' Add clauses for each part of the primary key.
                
                wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValueString(PositionsTable.ID0))
                
            Else
            
                wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qs)
                
            End If
     

            Return wc
        End Function
        
        ''' <summary>
        ''' Returns an empty WhereClause. The search arguments do not narrow it.
        ''' </summary>
        Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As string, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        
       
            PositionsTable.Instance.InnerFilter = Nothing
            
            Dim wc As WhereClause = New WhereClause
            Dim JoinToOneToOneTables As Boolean = false
            Dim JoinKeywordFound As Boolean = false
            Dim gstrAppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            
        
            Return wc
        End Function
          
          
        Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, autoTypeAheadWordSeparators, resultList, false)
        End Function
          
        ''' <summary>
        ''' Builds one type-ahead suggestion from resultItem and appends it to resultList. It
        ''' returns True only when a new, non-empty entry was added. foundIndex is -1 when
        ''' prefixText does not occur in resultItem. The comparison uses upper case in the current
        ''' thread culture.
        ''' </summary>
        Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            Dim returnString As String
            Dim foundIndex As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            Dim foundAt As Integer
            Dim wordSeparatorRegExp As Text.RegularExpressions.Regex
            Dim startLineBreak, endLineBreak As Integer
            Dim FoundStartLineBreak As Regex
            Dim FoundEndLineBreak As Regex
            Dim appended As Boolean = False
            'initially the returnString is empty since we may or may not find a complete word to suggest
            returnString = ""
            foundAt = 0
            
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not (foundIndex = 0)) Then
                ' AutoTypeAheadWordSeparators is a regular expression fragment placed directly
                ' before prefixText. prefixText is escaped, so it is matched as literal text.
                wordSeparatorRegExp = New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordSeparatorRegExp.IsMatch(resultItem) Then
                   foundIndex = wordSeparatorRegExp.Match(resultItem).Index
                   foundAt = 1               
                End If
                'Do not display any word if the item found is part of a word.
                If foundIndex >= 0 AndAlso Not resultItem(foundIndex).ToString() = " " Then
                   wordSeparatorRegExp = New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                   If wordSeparatorRegExp.IsMatch(resultItem) Then
                       foundIndex = wordSeparatorRegExp.Match(resultItem).Index
                       foundAt = 1
                   End If
                End If
            End If
            
            ' Only a match at the start, a match found through a separator pattern, or the
            ' "anywhereinstring" mode lets the item through. In every other case nothing is added
            ' and False is returned.
            If ((foundIndex = 0) Or (foundAt = 1) or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                ' combo box items are shown starting from the begining of the string only.
                'the length of the string from the point where the letters are matched is calculated and
                'if the length is greater than the combobox length only a part of string starting from 
                'AutoTypeAheadReturnColumn length char backwards from AutoTypeAheadReturnColumn is taken.
                'The substring is then adjusted to show the complete words in it starting either from the begining 
                'or from the end.
                        
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim wordSeparatorRegExp1 As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                    ' If found Index is not at the beginning of a word, then needs to display from beginning of matched word.
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordSeparatorRegExp1.IsMatch(resultItem) Then
                        foundIndex = wordSeparatorRegExp1.Match(resultItem).Index
                        foundAt = 1
                    End If

                    'Show the whole substring if available length is less than or equal to autocompletedropdown.
                    If (Len(resultItem) - foundIndex) <= columnLength Then
                     'If foundindex is 0 then no need to call getSubstringwithWholeWords to complete last word if cut off.
                        If foundIndex = 0 Then
                            returnString = resultItem
                         Else
                            returnString = resultItem.Substring(foundIndex)
                        End If
                     Else                  
                    'There is more string than size of the AutoTypeAheadReturnColumn
                    'Show part of string available within size of the AutoTypeAheadReturnColumn   
                          returnString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex, foundIndex + columnLength, Utils.StringUtils.Direction.Forward)
                          
                    End If
                
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                  ' CType rounds half to even. A columnLength of 15 gives 8 and 13 gives 6. This
                  ' is how many characters the window keeps before the match.
                  Dim leftOfResultItem As Integer = CType(columnLength / 2, Integer)
                   
                  If Len(resultItem) <= columnLength Then
                  ' if result item is less than the available column length, no need to extract substring
                    returnString = resultItem
                  ' if match is too close to the end of result item, return rightmost characters upto an available length from matched location
                  ElseIf foundIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundIndex < leftOfResultItem Then
                    ' This takes a window aligned to the right edge, ending at the last character.
                    ' It is used when the match sits too near the end to be centred.
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, Utils.StringUtils.Direction.Backward)
                  ' if match is too close to the beginning of resultItem then return leftmost number of characters
                  Else If foundIndex <= leftOfResultItem Then
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, Utils.StringUtils.Direction.Forward)
                  Else
                    returnString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - leftOfResultItem, foundIndex - leftOfResultItem + columnLength, Utils.StringUtils.Direction.Both)
                  End If
                  
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    
                    'Do not take substring but show the result item as a whole if returnString is empty and result item length is less than the available length.
                    Dim wordSeparatorRegExp1 As New Regex("\s", RegexOptions.IgnoreCase)

                    ' If found Index is not at the beginning of a word, then needs to display from beginning of matched word.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundIndex + 1) Else endOfMatch = foundIndex + 1
                    If wordSeparatorRegExp1.IsMatch(resultItem, endOfMatch) Then
                        foundIndex = wordSeparatorRegExp1.Match(resultItem, endOfMatch).Index
                    Else
                        foundIndex = resultItem.Length
                    End If
                       
                    If foundIndex > Len(resultItem) Then
                         foundIndex = Len(resultItem)
                    End If

                   If foundIndex <= columnLength Then
                      returnString = resultItem.Substring(0, foundIndex)
                   Else
                      'There is more string than size of the AutoTypeAheadReturnColumn
                      'Show part of string available within size of the AutoTypeAheadReturnColumn
                      returnString = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - columnLength, foundIndex, Utils.StringUtils.Direction.Backward)
                   End If
                End If

                ' Trimming to whole words can cut the prefix out of the window. In that case the
                ' suggestion is dropped instead of showing text that does not contain the typed
                ' characters.
                Dim matchIndex As Integer = returnString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)

                ' if search text is not found in the returnString don't add it to the returnString
                If matchIndex < 0 Then
                    Return False
                End If

                ' don't display a string across multiple lines
                ' if it has a linebreak in it, trim it up to the linebreak
                FoundStartLineBreak = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                startLineBreak = -1
                If FoundStartLineBreak.IsMatch(returnString, matchIndex) Then
                startLineBreak = FoundStartLineBreak.Match(returnString, matchIndex).Index
                End If
                If startLineBreak > -1 Then
                returnString = returnString.Substring(0, startLineBreak)
                End If
                ' if it has a linebreak in it, trim it before the linebreak
                FoundEndLineBreak = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                endLineBreak = -1
                If FoundEndLineBreak.IsMatch(returnString, matchIndex) Then
                        endLineBreak = FoundEndLineBreak.Match(returnString, matchIndex).Index
                End If
                If endLineBreak > -1 Then
                  returnString = returnString.Substring(endLineBreak + FoundEndLineBreak.Match(returnString, matchIndex).Length)
                End If

                ' also need to check if the returnString has not already been added
                ' it can't check this by simply doing array.Contains since the entry isn't exactly the same
                If Not String.IsNullOrEmpty(returnString) AndAlso Not resultList.Contains(returnString) Then
                    resultList.Add(returnString)
                    appended = True
                End If

            End If
            Return appended
        End Function
        
        Overridable Sub Validate()
        
        End Sub
        
        Overridable Sub Delete()
        
            
            If IsNewRecord = True Then 
                Exit Sub
            End If

        
            ' RecordUniqueId holds the XML key that DataBind wrote from the record's ID.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        
            BasePositionsTable.DeleteRecord(pkValue)	
            
        End Sub
        
        ''' <summary>
        ''' Reloading and binding run inside one transaction, and EndTransaction always runs. Any
        ''' exception becomes a script alert instead of failing the page.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    
            Try
            
                DbUtils.StartTransaction
                
                RegisterPostback()
                
                ' An error already on the page skips the rebind, so the values the user entered
                ' stay visible.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data and update the data source
                    LoadData()
                                    
                    DataBind()
                End If
            
            Catch ex As Exception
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

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            
            ' IsNewRecord is stored as its ToString text ("True" or "False") so Boolean.Parse can
            ' read it back. Blank or missing values leave the current value unchanged.
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                    CheckSum = myCheckSum
            End If
            
        End Sub


        Protected Overrides Function SaveViewState() As Object
                
            ViewState("IsNewRecord") = IsNewRecord.ToString()
                ViewState("CheckSum") = CheckSum
            
            Return MyBase.SaveViewState()
            
        End Function

        
        ' event handler for TextChanged
        Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        
        End Sub
        
        
    
#End Region
  
#Region "Helper Properties"
    
        Private _PreviousUIData As Hashtable = New Hashtable()
        
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set
                _PreviousUIData = value
            End Set
        End Property


        ' To take advantage of IntelliSense in the code behind, specify the DataSource type instead of just BaseRecord:
        '  DataSource = CType(value,EmployeesRecord)
        ' Similarly, when getting the value of the DataSource property, specify the DataSource type.
        ' For example, 
        ' Dim myEmployeesRecord as EmployeesRecord = CType(DataSource,EmployeesRecord)
        
        ' Get or set the UniqueId of the record currently loaded in this control.
        Public Property RecordUniqueId() as String
            Get
                ' The key is kept in view state so it survives postbacks. Delete and LoadData read
                ' it from here.
                Return CType(ViewState("BasePositionsRecordControl_Rec"), String)
            End Get
            Set
                ViewState("BasePositionsRecordControl_Rec") = value
            End Set
        End Property

        ' Get or set the data source record of this control. BaseApplicationRecordControl.DsRecordFromKey(key) is
        ' a convenient way to load this record.
        Public Shadows Property DataSource() as PositionsRecord
            Get
                ' The base field is cast to PositionsRecord. Storing any other record type there
                ' makes this getter throw.
                Return CType(_DataSource, PositionsRecord)
            End Get
            Set
                _DataSource = value
            End Set
        End Property
        
        
        ' Storing checksum on a hidden field to compare while updating the record.
        ' This will prevent two users modifing the save record (optimistic locking)
        Private _checkSum As String
        
        Public Overridable Property CheckSum As String
            Get
                Return _checkSum
            End Get
            Set
                _checkSum = value
            End Set
        End Property
        
      
    Private _TotalPages As Integer
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set
            _TotalPages = value
        End Set
    End Property

    Private _PageIndex As Integer
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set
            _PageIndex = value
        End Set
    End Property

    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
           Return _PageSize
        End Get
         Set
            _PageSize = value
        End Set
    End Property

    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set
            ' TotalPages is recomputed only when PageSize is positive, so PageSize must be set
            ' first. For example, 45 records with a PageSize of 10 give 5 pages.
            If PageSize > 0
              TotalPages = CInt(Math.Ceiling(CDbl(value) / CDbl(PageSize)))
            End If
            _TotalRecords = value
        End Set
    End Property
    
    Private _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set
            _DisplayLastPage = value
        End Set
    End Property

        Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
            Get
                ' Controls are found by ID on every access with a recursive search. The result is
                ' Nothing when the control is absent.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
            End Get
        End Property
        
        Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.TextBox)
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

#End Region
  
#Region "Helper Functions"
    
        
        Public Overloads Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
                    
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public overloads Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        
            Dim rec As PositionsRecord = Nothing
            
            ' GetRecord is never Nothing when it returns normally, so rec is Nothing only if it
            ' threw. That exception is swallowed.
            Try
                rec = Me.GetRecord()
              
            Catch ex As Exception
            End Try
            
            
            ' A URL without "{" placeholders is evaluated even when no record is available.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0
                ' Localization.
                
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem")) ' No such record.
            End If
            
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
            
        End Function
        
        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        
            Dim rec As PositionsRecord = Nothing
            
            Try
                rec = Me.GetRecord()
                
            Catch ex As Exception
            End Try
            
            
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0
                ' Localization.
                
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem")) ' No such record.
            End If
            
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                ' With includeSession False, the evaluation is called with false instead of the
                ' default.
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
            
        End Function

        ''' <summary>
        ''' Never returns Nothing. Without a record it returns an empty PositionsRecord so that
        ''' bindings get empty fields.
        ''' </summary>
        Public Overridable Function GetRecord() as PositionsRecord 
        
            If Not Me.DataSource Is Nothing Then
              Return Me.DataSource
            End If
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
              Return BasePositionsTable.GetRecord(RecordUniqueId, True)
            End If
            
            ' Return an empty record, so binding can happen with empty fields.
            Return New PositionsRecord()
        
            
        End Function
        
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The host page must derive from BaseApplicationPage, or this cast fails.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
#End Region


End Class
  
End Namespace
