Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business


Namespace Controls.Add_JobOpenings_Mobile

''' <summary>
''' Record control for the add-job-opening form. It loads one job opening, binds it to the
''' drop-downs and text boxes, and saves edits back.
''' </summary>
Public Class BaseJobOpeningsRecordControl
        Inherits BaseApplicationRecordControl

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        'The PreviousUIData property is used to store original values of 
        'the fields displayed in this control when the data record is loaded.
        ' These original values can later be accessed from other modules.
        Private _PreviousUIData As Hashtable = New Hashtable


#Region "Section 1: Public, Override and Virtual Methods"


#Region "ControlEventHandlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Handlers are attached on every Load, because handlers added in code do not persist
        ' across postbacks.
        AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
        AddHandler Me.DepartmentID.SelectedIndexChanged, AddressOf DepartmentID_SelectedIndexChanged 
        AddHandler Me.JobPosition.SelectedIndexChanged, AddressOf JobPosition_SelectedIndexChanged 
        AddHandler Me.Description.TextChanged, AddressOf Description_TextChanged 
        AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged 
        AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged
        End Sub

#End Region

'The LoadData method is called by the PreRender event handler to load data into the record. 
'The loads the record from the database based upon its unique identifier
'if given. If no unique identifier is given, a new record will be created, and if there is 
'sufficient information otherwise in the query string, the record may be
'initialized to values based on the query string data.
Public Overridable Sub LoadData()        
    ' A key held in ViewState wins over the query string. DataBind stores it once a saved record
    ' is shown, so postbacks reload the same row.
    If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> ""
        DataSource = JobOpeningsTable.GetRecord(RecordUniqueId, True)
        Return
    End If

    ' A Nothing clause means the query value was missing or did not decrypt. In that case a blank
    ' record is used and the control acts as an add form.
    Dim wc As WhereClause = Me.CreateWhereClause()
    If wc Is Nothing
        ' No where clause could be generated, therefore do not attempt to load a record.
        'This may be because only a New record can be created, or the primary key was not specified.
        DataSource = New JobOpeningsRecord()
        Return
    End If
    
    If Not wc.RunQuery
        ' The where clause was marked as not to be executed.
        DataSource = New JobOpeningsRecord()
        Return
    End If

    ' Asks for page 0 with a page size of 2. Only the first row is used.
    Dim recList() As JobOpeningsRecord = JobOpeningsTable.GetRecords(wc, Nothing, 0, 2)

    ' With no match, DataSource is not replaced and keeps whatever it held before. If that is
    ' Nothing, DataBind returns before setting any field.
    If recList.Length = 0 Then
        wc.RunQuery = False
        Return
    End If

    DataSource = CType(BaseRecord.Copy(recList(0), False), JobOpeningsRecord)
End Sub
        
        Public Overrides Sub DataBind()
            ' The DataBind method binds the data into the control.

            ' Call the DataBind method of the base class.
            MyBase.DataBind()
          
            ' Make sure that all data sources are initialized
            ClearControlsFromSession()
           
            If DataSource Is Nothing Then    
                Return 
            End If

            ' Call the Set methods for each controls on the panel
            
            SetDepartmentID()
            SetDepartmentIDLabel()
            SetDescription()
            SetDescriptionLabel()
            SetExpirationDate()
            SetExpirationDateLabel()
            SetJobPosition()
            SetJobPositionLabel()
            SetOpenDate()
            SetOpenDateLabel()

            SetCancelButton()
            
            
            ' IsNewRecord stays True until the record exists in the database. Delete relies on
            ' this to skip unsaved records.
            IsNewRecord = True
            If Me.DataSource.IsCreated Then                
                IsNewRecord = False
                
                If DataSource.GetID() IsNot Nothing Then
                    ' The key is stored as XML because Delete reads it back with
                    ' KeyValue.XmlToKey.
                    RecordUniqueId = DataSource.GetID().ToXmlString()
                End If
            End If
            Dim handled As Boolean = False
                                                
        End Sub
            
        
        '     Call this record to bind the department ID record control to the UI
        Public Overridable Sub SetDepartmentID()		        
            
    
             Dim selectedValue as String = Nothing
            
            ' A saved record shows its own department. A new one is preselected from the
            ' "DepartmentID" URL parameter.
            If DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated
                selectedValue = DataSource.DepartmentID.ToString()
            Else
                selectedValue = EvaluateFormula("URL(""DepartmentID"")")
            End If
            
            ' At most 100 departments are listed. A preselected value outside them is added
            ' separately.
            PopulateDepartmentIDDropDownList(selectedValue, 100)            
            
        End Sub
        
        '     Call this record to bind the description record control to the UI
        Public Overridable Sub SetDescription()		        
                    If DataSource IsNot Nothing AndAlso Me.DataSource.DescriptionSpecified Then
                           Dim formattedValue As String = DataSource.Format(JobOpeningsTable.Description)
                           Description.Text = formattedValue
                    Else ' The field is NULL or the entire record could not be loaded
                           Description.Text = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
                    End If
              AddHandler Description.TextChanged, AddressOf Description_TextChanged 
            
        End Sub
        
        '     Call this record to bind the expiration date record control to the UI
        Public Overridable Sub SetExpirationDate()
            ' The culture's short date pattern is lower-cased for the client-side DateFormat
            ' script, so "M/d/yyyy" becomes "m/d/yyyy". Single quotes are removed because the
            ' pattern sits inside a single-quoted script string.
            ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() + "')")
                    If DataSource IsNot Nothing AndAlso Me.DataSource.ExpirationDateSpecified Then
                           Dim formattedValue As String = DataSource.Format(JobOpeningsTable.ExpirationDate)
                           ExpirationDate.Text = formattedValue
                    Else ' The field is NULL or the entire record could not be loaded
                           ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
                    End If
              AddHandler ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged 
            
        End Sub
        
        '     Call this record to bind the job Position record control to the UI
        Public Overridable Sub SetJobPosition()		        
            
    
             Dim selectedValue as String = Nothing
            
            ' A saved record shows its own position. A new one is preselected from the
            ' "JobPosition" URL parameter.
            If DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated
                selectedValue = DataSource.JobPosition.ToString()
            Else
                selectedValue = EvaluateFormula("URL(""JobPosition"")")
            End If
            
            PopulateJobPositionDropDownList(selectedValue, 100)            
            
        End Sub
        
        '     Call this record to bind the open date record control to the UI
        Public Overridable Sub SetOpenDate()
            OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() + "')")
                    If DataSource IsNot Nothing AndAlso Me.DataSource.OpenDateSpecified Then
                           Dim formattedValue As String = DataSource.Format(JobOpeningsTable.OpenDate)
                           OpenDate.Text = formattedValue
                    Else ' The field is NULL or the entire record could not be loaded
                           OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
                    End If
              AddHandler OpenDate.TextChanged, AddressOf OpenDate_TextChanged 
            
        End Sub
        
        
        '     Call this record to bind the department i d label's record control to the UI
        Public Overridable Sub SetDepartmentIDLabel()
        End Sub
        
        '     Call this record to bind the description label's record control to the UI
        Public Overridable Sub SetDescriptionLabel()
        End Sub
        
        '     Call this record to bind the expiration date label's record control to the UI
        Public Overridable Sub SetExpirationDateLabel()
        End Sub
        
        '     Call this record to bind the job Position label's record control to the UI
        Public Overridable Sub SetJobPositionLabel()
        End Sub
        
        '     Call this record to bind the open date label's record control to the UI
        Public Overridable Sub SetOpenDateLabel()
        End Sub
        
        '     Call this method to reset any data sources or other settings that are
        '     stored statically that might be binding the records on this control.
        Public Overridable Sub ResetControl()
        End Sub
        
        

        ''' <summary>
        ''' Core overload that the others delegate to. It evaluates a formula against a record and
        ''' returns "" when the result is Nothing.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Variables are cleared first, so a reused evaluator does not carry values from an
            ' earlier call.
            e.Variables.Clear()
            If (variables IsNot Nothing) Then
                Dim enum1 As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                Do While (enum1.MoveNext())
                    e.Variables.Add(enum1.Current.Key, enum1.Current.Value)
                Loop
            End If
            ' Without an explicit record, the formula sees this control's DataSource.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)

            If result Is Nothing
                return ""
            End If

            ' The format is applied only when the formula has no "Format(" of its own, so a value
            ' is not formatted twice.
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If
            Return result.ToString()
         End Function

      

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
            
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        
        'The RegisterPostback method is called by the PreRender event handler
        Public Overridable Sub RegisterPostback()  
        
        End Sub

        'Save data into the database. The SaveData method is called by the page
        ' when the save button is clicked to save the data on the control into
        ' the database.
        Public Overridable Sub SaveData() 
            
            ' The record is reloaded before the UI values are parsed onto it. Without this, values
            ' would be written over a stale or Nothing DataSource.
            LoadData()
            Validate()
            GetUIData()
            
'     SaveData calls the Validate method, and thus when then it returns control, the page
'     should verify that the Page.IsValid property is true before continuing.
            If Me.DataSource.IsAnyValueChanged Then
                ' Nothing is written when no field changed.
                Me.DataSource.Save()                            
            End If
      
            ' These flags make PreRender reload and rebind, so the saved values are shown.
            DataChanged = True
            ResetData = True
            
        End Sub

    'The GetUIData method loads the data in the UI Controls  
      'into appropriate columns of the DataSource.
      'The software developer can override this method
      'to change the behavior of the method. However,
      'note that the method is invoked before validating the data.
      Public Overridable Sub GetUIData()
        GetDepartmentID()
        GetDescription()
        GetExpirationDate()
        GetJobPosition()
        GetOpenDate()
      End Sub
      
            
        '     Call this record to get the department ID into the record control
        Public Overridable Sub GetDepartmentID		        
                    
             DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(DepartmentID), JobOpeningsTable.DepartmentID)
        End Sub
        
        '     Call this record to get the description into the record control
        Public Overridable Sub GetDescription	
             DataSource.Parse(Description.Text, JobOpeningsTable.Description)
        End Sub
        
        '     Call this record to get the expiration date into the record control
        Public Overridable Sub GetExpirationDate	
             DataSource.Parse(ExpirationDate.Text, JobOpeningsTable.ExpirationDate)
        End Sub
        
        '     Call this record to get the job Position into the record control
        Public Overridable Sub GetJobPosition		        
                    
             DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(JobPosition), JobOpeningsTable.JobPosition)
        End Sub
        
        '     Call this record to get the open date into the record control
        Public Overridable Sub GetOpenDate	
             DataSource.Parse(OpenDate.Text, JobOpeningsTable.OpenDate)
        End Sub
        
        ''' <summary>
        ''' Builds the filter for the record named by the encrypted "JobOpenings" query value.
        ''' Returns Nothing when there is none.
        ''' </summary>
        Public Overridable Overloads Function CreateWhereClause() As WhereClause 
                
              Dim handled As Boolean = False
              ' Clears any filter left on the shared table instance, so it is not combined with
              ' this lookup.
              JobOpeningsTable.Instance.InnerFilter = Nothing
              Dim wc As New WhereClause
              Dim qs As String = Page.Request.QueryString("JobOpenings")
              If qs is Nothing OrElse qs.Trim = ""
                 Return Nothing
              End If
              qs = Page.Decrypt(qs) 
              If qs is Nothing OrElse qs.Trim = "" 
                 Return Nothing
              End If
              
              ' The decrypted value is kept in session under a fixed key.
              System.Web.HttpContext.Current.Session.Item("QueryString in Add-JobOpenings-Mobile") = qs
              
              ' The value may be an XML key or a bare ID0 value. Both end as an equality test on
              ' ID0.
              If KeyValue.IsXmlKey(qs) Then
                    Dim pkValue As KeyValue = KeyValue.XmlToKey(qs)
                    
                    wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobOpeningsTable.ID0))
              Else
                    wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qs)
              End If
              
              Return wc
              
        End Function

        Public overridable Overloads Function CreateWhereClause(ByVal searchText as string, ByVal fromSearchControl as string, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as string) As WhereClause        
           
          JobOpeningsTable.Instance.InnerFilter = Nothing
          Dim wc As New WhereClause()
          Dim handled As Boolean = False        
          
          Dim appRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)

          Return wc
        End Function

        ''' <summary>
        ''' Builds one type-ahead suggestion from resultItem and adds it to resultList. Returns True
        ''' only when a new, non-empty entry was added.
        ''' </summary>
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
        End Function

        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
	             
            ' HTML is converted to plain text first, so tags do not count toward positions or the
            ' column width.
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' Case-insensitive position of the prefix, using the current thread culture. The value
            ' is -1 when the prefix does not occur.
            Dim Index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture)) 
            Dim sTempResults As String = ""
            
            Dim matchFound As Boolean = false
            Dim result As Boolean = false 
            
            ' In "wordsstartingwithsearchstring" mode a match that is not at position 0 must
            ' follow a word separator. AutoTypeAheadWordSeparators is put straight into the regex,
            ' so it must be written as regex text.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And Not Index = 0 Then
              Dim searchString As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
              If searchString.IsMatch(resultItem) Then
                   Index = searchString.Match(resultItem).Index
                   matchFound = True
              End If
              If Index >= 0 AndAlso (Not resultItem.Chars(Index).ToString = " ") Then 
                 Dim searchString1 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                 If searchString1.IsMatch(resultItem) Then
                     Index = searchString1.Match(resultItem).Index
                     matchFound = True
                 End If
              End If
           End If
           
           
           ' A suggestion is accepted when the prefix starts the text, when a word-start match was
           ' found, or in "anywhereinstring" mode.
           If Index = 0 Or matchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then            
           
              If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring"))
                     Dim searchString As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                     If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso searchString.IsMatch(resultItem) Then 
                        Index = searchString.Match(resultItem).Index
                        matchFound = True
                     End If
	                 ' In "atbeginningofmatchedstring" mode the text is shown from the match
	                 ' onward. If that remainder is longer than columnLength, it is cut to whole
	                 ' words. For example, with length 60, Index 10 and columnLength 40, the
	                 ' remainder is 50, so the window is 10 to 50.
	                 If Len(resultItem) - Index <= columnLength Then
		                If Index = 0 Then
			                sTempResults = resultItem
		                Else
			                sTempResults = resultItem.Substring(Index)
		                End If
	                 Else
		                sTempResults = StringUtils.GetSubstringWithWholeWords(resultItem, Index, Index + columnLength, StringUtils.Direction.Forward)
	                 End If
               
              ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) 
                     ' Half the column width. CType rounds a half to the nearest even number, so
                     ' 25 gives 12 and 27 gives 14.
                     Dim iSubStringLength As Integer = CType(columnLength / 2, Integer)
	     
	                 ' Centres the window on the match. Text that fits is shown whole. A match
	                 ' near the end shows the tail. A match within the first half-width shows the
	                 ' head.
	                 If Len(resultItem) <= columnLength Then
		                sTempResults = resultItem
	                 ElseIf (Index + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - Index < iSubStringLength) Then
		                sTempResults = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)		
	                 ElseIf Index <= iSubStringLength Then
		                sTempResults = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
	                 Else
		                sTempResults = StringUtils.GetSubstringWithWholeWords(resultItem, Index - iSubStringLength, Index - iSubStringLength + columnLength, StringUtils.Direction.Both)
	                 End If    
              ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring"))
                      ' In "atendofmatchedstring" mode the window ends at the first whitespace
                      ' after the end of the match, or at the end of the text. For example, with
                      ' "Senior Data Analyst" and prefix "Data", Index 7 moves to the space at 11,
                      ' and the result is "Senior Data".
                      Dim searchString As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
		              
		              Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(Index, 0), System.StringComparison.CurrentCultureIgnoreCase)
		              If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), Index + 1) Else endOfMatch = Index + 1
		              If (searchString.IsMatch(resultItem, endOfMatch))
		                   Index = searchString.Match(resultItem, endOfMatch).Index
		              Else
			               Index = resultItem.Length
		              End If
		              	              
		                  If Index > Len(resultItem) Then
		                    		Index = Len(resultItem)
		                  End If
		
		                  ' If the end position fits within columnLength, the text is taken from
		                  ' the start. Otherwise the columnLength characters ending there are
		                  ' taken, trimmed to whole words.
		                  If Index <= columnLength Then
			                    sTempResults = resultItem.Substring(0, Index)
		                  Else
			                    sTempResults = StringUtils.GetSubstringWithWholeWords(resultItem, Index - columnLength, Index, StringUtils.Direction.Backward)
		                  End If    
                    
              End If
          
          	  ' The trimming above can push the prefix out of the window. In that case the
          	  ' suggestion is rejected and nothing is added.
          	  Dim leftOverChars = sTempResults.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
	           If leftOverChars < 0 Then
		          Return False
	          End If
	
	          ' Keeps only the line that holds the prefix. This step cuts at the first CRLF or LF
	          ' at or after the prefix position.
	          Dim searchstr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
	          Dim leadingLineBreak As Integer = -1
	          If searchstr.IsMatch(sTempResults, leftOverChars) Then
		         leadingLineBreak = searchstr.Match(sTempResults, leftOverChars).Index
	          End If
	          If leadingLineBreak > -1 Then
                  sTempResults = sTempResults.Substring(0, leadingLineBreak)
	          End If
	
	          ' RightToLeft makes the search start at the prefix position and run backwards, so it
	          ' finds the last line break before the prefix. Everything up to and including that
	          ' break is dropped. The match is repeated below only to get its length, which is 2
	          ' for CRLF and 1 for LF. leftOverChars is still valid here because the cut above
	          ' only removed text after it.
	          Dim endSearchStr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
	          Dim trailingLineBreak As Integer = -1

	          If endSearchStr.IsMatch(sTempResults, leftOverChars)
		          trailingLineBreak = endSearchStr.Match(sTempResults, leftOverChars).Index
	          End If
	          If trailingLineBreak > -1 Then
		          sTempResults = sTempResults.Substring(trailingLineBreak + endSearchStr.Match(sTempResults, leftOverChars).Length)
	          End If
	

              ' Empty results and exact duplicates are never added, so the list holds each
              ' suggestion once.
              If Not String.IsNullOrEmpty(sTempResults) AndAlso Not resultList.Contains(sTempResults)
                 resultList.Add(sTempResults)
                 result = True
              End If        
                
            End If
            
            return result
            
        End Function

        'Validate method is called by SaveData to perform any user-defined validation 
        ' on the user interface before attempting to save the data.
        Public Overridable Sub Validate()
        
        End Sub

        Public Overridable Sub Delete()
            ' Unsaved records have no stored key, so nothing is deleted.
            If Me.IsNewRecord Then
                Return
            End If
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            JobOpeningsTable.DeleteRecord(pk)

        End Sub
#End Region

#Region "Event Handlers" 
        'This event handler is called in the PreRender stage of the page processing.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender 
            ' All work in PreRender runs inside one transaction. EndTransaction in Finally runs
            ' even when loading fails.
            Try          
                ' Every action on this page will go into one transaction in the Application database
                ' If the connection is already not in a transaction on all the available databases, 
                ' start a transaction in each one of them.
                DbUtils.StartTransaction
                ' Every control on the page registers itself so that it can receive post back events.
                ' All the dynamically created controls (like column or form controls) do their
                ' registration in the PreRender event. The registration needs to be complete by
                ' the time LoadPostData is called in the page life cycle.
                RegisterPostback()
                
        
                ' After an error nothing is reloaded, so the values the user posted stay in the
                ' controls.
                If Not Page.ErrorOnPage AndAlso(Page.IsPageRefresh OrElse DataChanged OrElse ResetData) Then
                    ' Re-load the data from the database if this is a refresh or
                    ' the data on the page was changed. Loading the data on PreRender,
                    ' gives all the other components on the page a chance to modify the
                    ' data before the page is displayed
                    ' Load
                    LoadData()
                    DataBind()
                
        
                End If
                            
            Catch ex As Exception
                ' Errors are shown to the user as a script alert instead of being rethrown.
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub
                
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save UI controls to session        
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
            ' Clear UI controls from session
        End Sub

        ''' <summary>
        ''' Both values are stored as strings. Blank entries are ignored, and Boolean.Parse reads
        ''' the "True" or "False" written by SaveViewState.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            ' Load ViewState for user controls
            Dim sIsNewRecord As String = ViewState("IsNewRecord")
            if (sIsNewRecord  IsNot Nothing) AndAlso (sIsNewRecord.Trim <> "")
                IsNewRecord  = Boolean.Parse(sIsNewRecord)
            End If
            Dim sCheckSum As String = ViewState("CheckSum")
            if (sCheckSum  IsNot Nothing) AndAlso (sCheckSum.Trim <> "")
                CheckSum  = sCheckSum
            End If
        End Sub

        ''' <summary>
        ''' The values must go into ViewState before MyBase.SaveViewState runs, or they are not part
        ''' of the saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ' Save view state for user controls
            ViewState("IsNewRecord") = IsNewRecord.ToString()
            ViewState("CheckSum") = CheckSum
            Return MyBase.SaveViewState()
        End Function

       
    
        'Set the Cancel button properties
        Public Overridable Sub SetCancelButton()        
        End Sub
    
        ' Create a where clause for the filter  in the DepartmentIDDropDownList.
        ' This function is called by PopulateDepartmentIDDropDownList to load the items in the DepartmentIDDropDownList.
        Public Overridable Function CreateWhereClause_DepartmentIDDropDownList() As WhereClause

	Dim wc As WhereClause = New WhereClause()
          
	Return wc
        End Function
        
        ' Create a where clause for the filter  in the JobPositionDropDownList.
        ' This function is called by PopulateJobPositionDropDownList to load the items in the JobPositionDropDownList.
        Public Overridable Function CreateWhereClause_JobPositionDropDownList() As WhereClause

	Dim wc As WhereClause = New WhereClause()
          
	Return wc
        End Function
        
        ' This function gets the data from the database and loads it into
        ' the DepartmentIDDropDownList dropdown.
        Protected Overridable Sub PopulateDepartmentIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' The list is rebuilt on every bind. The first item is always the "Please select"
            ' entry with the value "--PLEASE_SELECT--".
            DepartmentID.Items.Clear()
	        Dim noValueFormat As String = Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem")
   	        DepartmentID.Items.Insert(0, new ListItem(noValueFormat, "--PLEASE_SELECT--"))           
            

            Dim wc As WhereClause = CreateWhereClause_DepartmentIDDropDownList()
            
 	        ' Setup the sorting
 	        Dim orderByClause As OrderBy = New OrderBy(False, False)
            orderByClause.Add(BaseDepartmentsTable.Name, OrderByItem.OrderDir.Asc)
                        
            ' Get the columns to be selected for this foreign key 
            Dim selectList As Generic.IDictionary(Of String, Object) = New Dictionary(Of String, Object)
   	        
     		Dim records As DepartmentsRecord() = Nothing

            Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
        If wc.RunQuery
     		Dim recordsFetched As Integer = 0
     		Dim loopIndex As Integer = 0
     		Dim valueAdded As ArrayList = new ArrayList()
     		Do 
                    ' Fetches page loopIndex with page size maxItems. The loop stops on a short
                    ' page or once maxItems items have been added. For example, with maxItems 100
                    ' and 3 duplicate values on the first full page, 97 items are added and page 1
                    ' is fetched next.
                    records = BaseDepartmentsTable.GetRecords(wc, orderByClause, loopIndex, maxItems)
       			For Each record As DepartmentsRecord In records
       			    Dim val As String = Nothing
       			    Dim displayValue As String = Nothing 
                    Dim isValueExpression As Boolean
                    If (record.ID0Specified)
                        val = record.ID0.ToString()
     					   ' Records without ID0, or whose value is already in the list, are
     					   ' skipped and do not count toward maxItems.
     					   If recordsFetched < maxItems AndAlso DepartmentID.Items.FindByValue(val) Is Nothing
     						 ' Obtaining the DFKA of the record from DDL 
     						 isValueExpression = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)  
     					   If isValueExpression AndAlso BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                              displayValue = JobOpeningsTable.GetDFKA(record, BaseJobOpeningsTable.DepartmentID)
                            End If
                              
                            ' The formatted Name is used when the column is not an expandable
                            ' foreign key or the display-as value came back empty.
                            If Not isValueExpression Or String.IsNullOrEmpty(displayValue) Then
                               displayValue = CType(record, DepartmentsRecord).Format(BaseDepartmentsTable.Name)
                            End If
                            
       							' A blank name falls back to the ID, so no item has empty text.
       							If displayValue Is Nothing OrElse displayValue.Trim() = "" Then
                                displayValue = val        '     If the foreign key is null, display the ID
                            End If

					        
       							If IsNothing(displayValue) Then
       								displayValue = ""	
       							End If
       							displayValue = displayValue.Trim()               
                                ' Display text is capped at 50 characters plus "...", which is 53
                                ' in all.
                                If displayValue.Length > 50 Then	      
                                    displayValue = displayValue.Substring(0, 50) & "..."                    
         		                End If  


                            ' Duplicate display texts are told apart by appending up to 38
                            ' characters of the value. For example, two "Sales" rows with IDs 4
                            ' and 9 become "Sales (ID 4)" and "Sales (ID 9)". Once the first item
                            ' is renamed, FindByText no longer finds it. valueAdded still holds
                            ' the text, so a third "Sales" also gets its ID.
                            Dim item As ListItem = DepartmentID.Items.FindByText(displayValue)
           					 If Not IsNothing(item)
           						 valueAdded.Add(displayValue)
           						 If Not String.IsNullOrEmpty(item.Value)
           						    item.Text = displayValue & " (ID " & item.Value.Substring(0, Math.Min(item.Value.Length, 38)) & ")"
           						 End If    							  
           					 End If
 							 Dim cbItem As ListItem = New ListItem(displayValue, val)
                             DepartmentID.Items.Add(cbItem)
                             If valueAdded.Contains(displayValue)
       							If Not String.IsNullOrEmpty(val)
               						   cbItem.Text = displayValue & " (ID " & val.Substring(0, Math.Min(val.Length, 38)) & ")"
                                 End If
                             End If
                             recordsFetched += 1
                         End If
                    End If
                Next
                loopIndex += 1
            Loop While records.Length = maxItems AndAlso recordsFetched < maxItems
	    End If

            ' The selected value may lie outside the loaded rows, for example beyond maxItems or
            ' outside the filter. It is tried as a value, then as display text, and only then
            ' fetched by ID0 and put into the list.
            If Not selectedValue is nothing AndAlso selectedValue.Trim <> "" AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedValue(DepartmentID, selectedValue)  AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(DepartmentID, selectedValue)     
				Dim additionalFilters As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
          	   	Dim selectedWhereClause As WhereClause = New WhereClause()
              
              additionalFilters.AddFilter(New ColumnValueFilter(BaseDepartmentsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
          
              selectedWhereClause.AddFilter(additionalFilters, CompoundFilter.CompoundingOperators.And_Operator)
	    	   	Dim selectedRecords As DepartmentsRecord()
				' Any error in this lookup is ignored, and the list stays as built above.
				Try
     			   selectedRecords = BaseDepartmentsTable.GetRecords(selectedWhereClause, New OrderBy(false, false), 0, 1)
              
					Dim selectedSelectList As Generic.IDictionary(Of String, Object) = New Dictionary(Of String, Object)
			   
			   
     				If Not selectedRecords Is Nothing AndAlso selectedRecords.Length = 1
       					Dim selectedRecord As DepartmentsRecord = selectedRecords(0)
       					Dim val As String = Nothing
       					Dim displayValue As String = Nothing
 					Dim isValueExpression As Boolean

        					If (selectedRecord.ID0Specified)
          						  val = selectedRecord.ID0.ToString()

          						  ' Obtaining the DFKA of the record from DDL
          						  isValueExpression = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)
          						  
          						  If isValueExpression AndAlso BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
          							displayValue = JobOpeningsTable.GetDFKA(selectedRecord, BaseJobOpeningsTable.DepartmentID)
          						  End If
          						  
            					If Not isValueExpression Or String.IsNullOrEmpty(displayValue) Then
                          				displayValue = selectedRecord.Format(BaseDepartmentsTable.Name)
                          End If
                          If displayValue Is Nothing OrElse displayValue.Trim() = "" Then
                            displayValue = val
                          End If
                          Dim item As ListItem = New ListItem(displayValue, val)
                          BaseClasses.Utils.MiscUtils.ResetSelectedItem(DepartmentID , item)
                          
        					End If
     				End If
				Catch
				
				End Try
				
			End If
        End Sub

        ' This function gets the data from the database and loads it into
        ' the JobPositionDropDownList dropdown.
        Protected Overridable Sub PopulateJobPositionDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            ' Same rules as the department list, ordered by Title0 instead of Name.
            JobPosition.Items.Clear()
	        Dim noValueFormat As String = Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem")
   	        JobPosition.Items.Insert(0, new ListItem(noValueFormat, "--PLEASE_SELECT--"))           
            

            Dim wc As WhereClause = CreateWhereClause_JobPositionDropDownList()
            
 	        ' Setup the sorting
 	        Dim orderByClause As OrderBy = New OrderBy(False, False)
            orderByClause.Add(BasePositionsTable.Title0, OrderByItem.OrderDir.Asc)
                        
            ' Get the columns to be selected for this foreign key 
            Dim selectList As Generic.IDictionary(Of String, Object) = New Dictionary(Of String, Object)
   	        
     		Dim records As PositionsRecord() = Nothing

            Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
        If wc.RunQuery
     		Dim recordsFetched As Integer = 0
     		Dim loopIndex As Integer = 0
     		Dim valueAdded As ArrayList = new ArrayList()
     		Do 
                    records = BasePositionsTable.GetRecords(wc, orderByClause, loopIndex, maxItems)
       			For Each record As PositionsRecord In records
       			    Dim val As String = Nothing
       			    Dim displayValue As String = Nothing 
                    Dim isValueExpression As Boolean
                    If (record.ID0Specified)
                        val = record.ID0.ToString()
     					   If recordsFetched < maxItems AndAlso JobPosition.Items.FindByValue(val) Is Nothing
     						 ' Obtaining the DFKA of the record from DDL 
     						 isValueExpression = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)  
     					   If isValueExpression AndAlso BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                              displayValue = JobOpeningsTable.GetDFKA(record, BaseJobOpeningsTable.JobPosition)
                            End If
                              
                            If Not isValueExpression Or String.IsNullOrEmpty(displayValue) Then
                               displayValue = CType(record, PositionsRecord).Format(BasePositionsTable.Title0)
                            End If
                            
       							If displayValue Is Nothing OrElse displayValue.Trim() = "" Then
                                displayValue = val        '     If the foreign key is null, display the ID
                            End If

					        
       							If IsNothing(displayValue) Then
       								displayValue = ""	
       							End If
       							displayValue = displayValue.Trim()               
                                If displayValue.Length > 50 Then	      
                                    displayValue = displayValue.Substring(0, 50) & "..."                    
         		                End If  


                            Dim item As ListItem = JobPosition.Items.FindByText(displayValue)
           					 If Not IsNothing(item)
           						 valueAdded.Add(displayValue)
           						 If Not String.IsNullOrEmpty(item.Value)
           						    item.Text = displayValue & " (ID " & item.Value.Substring(0, Math.Min(item.Value.Length, 38)) & ")"
           						 End If    							  
           					 End If
 							 Dim cbItem As ListItem = New ListItem(displayValue, val)
                             JobPosition.Items.Add(cbItem)
                             If valueAdded.Contains(displayValue)
       							If Not String.IsNullOrEmpty(val)
               						   cbItem.Text = displayValue & " (ID " & val.Substring(0, Math.Min(val.Length, 38)) & ")"
                                 End If
                             End If
                             recordsFetched += 1
                         End If
                    End If
                Next
                loopIndex += 1
            Loop While records.Length = maxItems AndAlso recordsFetched < maxItems
	    End If

            ' Same fallback as the department list: value first, then display text, then a lookup
            ' by ID0.
            If Not selectedValue is nothing AndAlso selectedValue.Trim <> "" AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedValue(JobPosition, selectedValue)  AndAlso Not BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(JobPosition, selectedValue)     
				Dim additionalFilters As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
          	   	Dim selectedWhereClause As WhereClause = New WhereClause()
              
              additionalFilters.AddFilter(New ColumnValueFilter(BasePositionsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
          
              selectedWhereClause.AddFilter(additionalFilters, CompoundFilter.CompoundingOperators.And_Operator)
	    	   	Dim selectedRecords As PositionsRecord()
				Try
     			   selectedRecords = BasePositionsTable.GetRecords(selectedWhereClause, New OrderBy(false, false), 0, 1)
              
					Dim selectedSelectList As Generic.IDictionary(Of String, Object) = New Dictionary(Of String, Object)
			   
			   
     				If Not selectedRecords Is Nothing AndAlso selectedRecords.Length = 1
       					Dim selectedRecord As PositionsRecord = selectedRecords(0)
       					Dim val As String = Nothing
       					Dim displayValue As String = Nothing
 					Dim isValueExpression As Boolean

        					If (selectedRecord.ID0Specified)
          						  val = selectedRecord.ID0.ToString()

          						  ' Obtaining the DFKA of the record from DDL
          						  isValueExpression = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)
          						  
          						  If isValueExpression AndAlso BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
          							displayValue = JobOpeningsTable.GetDFKA(selectedRecord, BaseJobOpeningsTable.JobPosition)
          						  End If
          						  
            					If Not isValueExpression Or String.IsNullOrEmpty(displayValue) Then
                          				displayValue = selectedRecord.Format(BasePositionsTable.Title0)
                          End If
                          If displayValue Is Nothing OrElse displayValue.Trim() = "" Then
                            displayValue = val
                          End If
                          Dim item As ListItem = New ListItem(displayValue, val)
                          BaseClasses.Utils.MiscUtils.ResetSelectedItem(JobPosition , item)
                          
        					End If
     				End If
				Catch
				
				End Try
				
			End If
        End Sub


        'CANCEL button event handler
         Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
                 
            Dim result As Boolean = true         
            Dim errorMessage As String = ""
            Try
                
        ' Inside a popup, named by a non-empty "target" request value, the window is closed by
        ' script and no redirect happens.
        If Page.Request("target") <> "" Then
          result = False 
          ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
        End If

            Catch ex As Exception
                result = false
                ' On failure the page is flagged and the user stays on it.
                Page.ErrorOnPage = True
                
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                
            End Try

            ' Control values are kept in session before going back to the previous page.
            If result Then
                Page.ShouldSaveControlsToSession = True
                Page.RedirectBack() 
            End If            
                 
         End Sub

        'DepartmentID selectedIndexChanged event handler
        Protected Overridable Sub DepartmentID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
            
        ' A value and text left in session under this list's ClientID are appended and selected.
        ' Both must be non-empty. They are removed afterwards, so they apply only once.
        Dim selectedValue As String = Page.Session(DepartmentID.ClientID & "_SelectedValue")
        Dim displayText As String = Page.Session(DepartmentID.ClientID & "_SelectedDisplayText")
     
        If displayText <> "" AndAlso selectedValue <> "" Then 
        DepartmentID.Items.Add(new ListItem(displayText, selectedValue))
        DepartmentID.SelectedIndex = DepartmentID.Items.Count - 1
        

                Page.Session.Remove(DepartmentID.ClientID & "_SelectedValue")
                Page.Session.Remove(DepartmentID.ClientID & "_SelectedDisplayText")
        End If    
    
           
        End Sub

        'JobPosition selectedIndexChanged event handler
        Protected Overridable Sub JobPosition_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs) 
            
        ' Same session handoff as the department list, keyed by this list's ClientID.
        Dim selectedValue As String = Page.Session(JobPosition.ClientID & "_SelectedValue")
        Dim displayText As String = Page.Session(JobPosition.ClientID & "_SelectedDisplayText")
     
        If displayText <> "" AndAlso selectedValue <> "" Then 
        JobPosition.Items.Add(new ListItem(displayText, selectedValue))
        JobPosition.SelectedIndex = JobPosition.Items.Count - 1
        

                Page.Session.Remove(JobPosition.ClientID & "_SelectedValue")
                Page.Session.Remove(JobPosition.ClientID & "_SelectedDisplayText")
        End If    
    
           
        End Sub

        
          '     called when the value of the description record control is changed by the user
          '     override to provide a custom handler
          Protected Overridable Sub Description_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs) 

          End Sub
            
       
          '     called when the value of the expiration date record control is changed by the user
          '     override to provide a custom handler
          Protected Overridable Sub ExpirationDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs) 

          End Sub
            
       
          '     called when the value of the open date record control is changed by the user
          '     override to provide a custom handler
          Protected Overridable Sub OpenDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs) 

          End Sub
            
        

#End Region  
     
        ' -------------------------------------------------------------------------
        '  Public member functions 
        ' -------------------------------------------------------------------------
#Region "Public Members"         

        Public Overridable Property PreviousUIData() As  Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
    
    
    ''' <summary>
    ''' Kept in ViewState, so the record key survives postbacks.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return ViewState("BaseJobOpeningsRecordControl_Rec")
        End Get
        Set(ByVal Value As String)
            ViewState("BaseJobOpeningsRecordControl_Rec") = Value
        End Set
    End Property           
    
    
    Public Shadows Property DataSource() As JobOpeningsRecord
        Get
            Return Me._DataSource
        End Get
        Set(ByVal Value As JobOpeningsRecord)
            Me._DataSource = Value
        End Set
    End Property

    
          Private _checkSum As String
          'The CheckSum property is used to identify whether the record is
          ' changed by some other user. The property gets the checksum of 
          'individual columns on the form and calculates an overall
          'CheckSum for the record.
          ' This functionality is currently not implemented.
          Public Overridable Property CheckSum() As String
                Get
                      CheckSum = _checkSum
                End Get
                Set(ByVal Value As String)
                      _checkSum = Value
                End Set
          End Property  
    
           Private _TotalPages As Integer
           Public Property TotalPages() As Integer
                Get
                    TotalPages = _TotalPages
                End Get
                Set(ByVal value As Integer)
                    _TotalPages = value
                End Set
           End Property

           Private _PageIndex As Integer
           Public Property PageIndex() As Integer
                Get
                    PageIndex = _PageIndex
                End Get
                Set(ByVal value As Integer)
                    _PageIndex = value
                End Set
           End Property

           Private _PageSize As Integer
           Public Property PageSize() As Integer
                Get
                    PageSize = _PageSize
                End Get
                Set(ByVal value As Integer)
                    _PageSize = value
                End Set
           End Property

           Private _TotalRecords As Integer
           Public Property TotalRecords() As Integer
                Get
                    TotalRecords = _TotalRecords
                End Get
                Set(ByVal value As Integer)
                    ' PageSize must be set first, or TotalPages is left unchanged. For example, 45
                    ' records with a page size of 20 gives 3 pages.
                    If (PageSize > 0)
                        TotalPages = Math.Ceiling(value / PageSize)
                    End If
                    _TotalRecords = value
                End Set
           End Property

           Private _DisplayLastPage As Boolean
           Public Property DisplayLastPage() As Boolean
                Get
                    DisplayLastPage = _DisplayLastPage
                End Get
                Set(ByVal value As Boolean)
                    _DisplayLastPage = value
                End Set
           End Property  
           
      
        ''' <summary>
        ''' Each access searches the control tree again, and nothing is cached.
        ''' </summary>
        Public ReadOnly Property CancelButton() As ImageButton
            Get
                return MiscUtils.FindControlRecursively(Me, "CancelButton")
            End Get
        End Property
      
        Public ReadOnly Property DepartmentID() As DropDownList
          Get
              Return MiscUtils.FindControlRecursively(Me, "DepartmentID")
          End Get
        End Property
        
        Public ReadOnly Property DepartmentIDLabel() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel")
          End Get
        End Property
      
        Public ReadOnly Property Description() As TextBox
          Get
              Return MiscUtils.FindControlRecursively(Me, "Description")
          End Get
        End Property
        
        Public ReadOnly Property DescriptionLabel() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "DescriptionLabel")
          End Get
        End Property
      
        Public ReadOnly Property ExpirationDate() As TextBox
          Get
              Return MiscUtils.FindControlRecursively(Me, "ExpirationDate")
          End Get
        End Property
        
        Public ReadOnly Property ExpirationDateLabel() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel")
          End Get
        End Property
      
        Public ReadOnly Property JobPosition() As DropDownList
          Get
              Return MiscUtils.FindControlRecursively(Me, "JobPosition")
          End Get
        End Property
        
        Public ReadOnly Property JobPositionLabel() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "JobPositionLabel")
          End Get
        End Property
      
        Public ReadOnly Property OpenDate() As TextBox
          Get
              Return MiscUtils.FindControlRecursively(Me, "OpenDate")
          End Get
        End Property
        
        Public ReadOnly Property OpenDateLabel() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "OpenDateLabel")
          End Get
        End Property
      
        
        Public ReadOnly Property Title() As Literal
          Get
              Return MiscUtils.FindControlRecursively(Me, "Title")
          End Get
        End Property
        
          
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function 'ModifyRedirectUrl
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function 'ModifyRedirectUrl
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            ' Replace the field values in the destination URL
            Dim rec As JobOpeningsRecord = Nothing      
            
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' This exception would be thrown if the current record is
                ' deleted. In this case we just ignore the exception
            End Try
                                
            ' rec stays Nothing only when GetRecord throws. In that case a URL with "{"
            ' placeholders cannot be filled and an error is raised, while URLs without
            ' placeholders pass through.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
              ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function 'EvaluateExpressions
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            ' Replace the field values in the destination URL
            Dim rec As JobOpeningsRecord = Nothing      
            
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' This exception would be thrown if the current record is
                ' deleted. In this case we just ignore the exception
			End Try
                                
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
              ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, False is passed on to the overload that takes it.
            If includeSession Then
                  Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                  Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End Function  'EvaluateExpressions

        ''' <summary>
        ''' A blank record is returned instead of Nothing when no DataSource or stored key is set.
        ''' </summary>
        Public Overridable Function GetRecord() As JobOpeningsRecord
            if Me.DataSource IsNot Nothing then
                   Return Me.DataSource
            End If
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
                   Return JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return New JobOpeningsRecord()
        End Function
                
       Public  Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The host page must be a BaseApplicationPage, or the cast throws
                ' InvalidCastException.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

      
End Class
  
End Namespace
