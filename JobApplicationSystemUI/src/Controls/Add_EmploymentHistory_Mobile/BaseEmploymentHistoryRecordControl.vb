' Drives a form that adds or edits one employment history row and links it to an applicant chosen
' from a dropdown of applications. Before rendering, PreRender opens a transaction and runs
' LoadData then DataBind. LoadData finds the row from RecordUniqueId held in ViewState, or from an
' encrypted "EmploymentHistory" query-string key, or starts a new record. DataBind pushes field
' values into the text boxes and list, while SaveData repeats LoadData, then Validate, GetUIData
' and Save. The EvaluateFormula overloads all funnel into one evaluator routine, and
' FormatSuggestions cuts a type-ahead match down to a short snippet.
#Region "Imports statements"

Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports BaseClasses.Utils
Imports System.Text.RegularExpressions
#End Region

  
Namespace Controls.Add_EmploymentHistory_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' Base control for the employment history record; it works on one EmploymentHistoryRecord exposed
''' through the shadowed DataSource property, and keeps RecordUniqueId, IsNewRecord and CheckSum in
''' ViewState so they survive postbacks.
''' </summary>
Public Class BaseEmploymentHistoryRecordControl
        Inherits BaseApplicationRecordControl
        
#Region "Control level constants and variables"

        ''' <summary>
        ''' Delegate bound to whichever EvaluateFormula overload matches the delegate type's
        ''' signature, so data-source code can evaluate formulas through this control's evaluator
        ''' setup, with this control as CallingControl.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

#Region "Control Button Handlers"

        ''' <summary>
        ''' Empty Init hook; derived classes can override it, and because it is Overridable with a
        ''' Handles clause it still runs on Init.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


            ' ASP.NET does not keep event handler attachments between requests, so every Load
            ' wires the Cancel button and field events again before postback events are raised.
            AddHandler Me.CancelButton.Click, AddressOf Me.CancelButton_Click
            AddHandler Me.ApplicantID.SelectedIndexChanged, AddressOf Me.ApplicantID_SelectedIndexChanged
            AddHandler Me.DateLeft.TextChanged, AddressOf Me.DateLeft_TextChanged
            AddHandler Me.DateStarted.TextChanged, AddressOf Me.DateStarted_TextChanged
            AddHandler Me.EmployerLocation.TextChanged, AddressOf Me.EmployerLocation_TextChanged
            AddHandler Me.EmployerName.TextChanged, AddressOf Me.EmployerName_TextChanged
            AddHandler Me.JobTitle.TextChanged, AddressOf Me.JobTitle_TextChanged
        End Sub

#End Region

#Region "DataBinding and related functions"

    
        ''' <summary>
        ''' Load the record from the database based on the uniqueId
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub LoadData()
              
            ' Load the Record based on Unique Id.
            If Not RecordUniqueId Is Nothing AndAlso (Not ( RecordUniqueId.Trim() = "" )) Then
                ' A key kept from an earlier DataBind takes priority, so postbacks reload the same
                ' row without reading the URL again.
                DataSource = EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            
            Dim recList() As EmploymentHistoryRecord
            
            ' CreateWhereClause returns Nothing when the URL has no usable key; a new, unsaved
            ' record is then bound, which is how the page behaves as an add form.
            Dim wc As WhereClause = CreateWhereClause()
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' tell the derived class that there are no records to load so that
                ' they can take appropriate action. (most probably they will load a new dummy record)  
                DataSource = New EmploymentHistoryRecord()
                Return
            End If

            ' Retrieve the record from the database
            recList = EmploymentHistoryTable.GetRecords(wc, Nothing,  0, 2 )
            ' With no match DataSource is left unchanged (Nothing on a first load), so DataBind
            ' returns early and no fields are filled in.
            If recList.Length = 0 Then
                ' set runQuery to false in case there are any other controls
                ' on this page linked to this control
                wc.RunQuery = False
                
               
                Return 
            End If
            
            ' The object returned by BaseRecord.Copy for the first match, with False as its second
            ' argument, is cast back to EmploymentHistoryRecord and becomes the DataSource.
            DataSource = CType(BaseRecord.Copy(recList(0), False), EmploymentHistoryRecord)
              
                     
            
        End Sub


        ''' <summary>
        ''' Binds the UI controls to the current record
        ''' </summary>
        Overrides Sub DataBind()
            ' Base binding runs first, then the session-held control state is cleared, before any
            ' field is set from the record.
            MyBase.DataBind()

            ' The first step in DataBind() is to initialize the viewstate variable
            ClearControlsFromSession()

            ' The DataSource should have already been loaded.  Here, we add extra logic
            ' necessary to bind the data to the user interface controls.  In this
            ' function, you should only load data into from the DataSource into the UI.
            ' You should not modify the DataSource in this function.

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Nothing loaded means nothing to show: the controls keep their current values and
                ' IsNewRecord is not touched.
                Return
            End If

                
            
            ' Load data from each DataSource field to the appropriate web control
            
            ' Call the Set methods for each controller (except for readonly fields) where the passed-in value
            ' is from the DataSource 
            Me.SetApplicantID()
            Me.SetApplicantIDLabel()
            Me.SetDateLeft()
            Me.SetDateLeftLabel()
            Me.SetDateStarted()
            Me.SetDateStartedLabel()
            Me.SetEmployerLocation()
            Me.SetEmployerLocationLabel()
            Me.SetEmployerName()
            Me.SetEmployerNameLabel()
            Me.SetJobTitle()
            Me.SetJobTitleLabel()
            ' Each Set method reads only the DataSource, so the order of these calls does not
            ' matter; the label setters and SetCancelButton are empty hooks for derived classes.
            Me.SetCancelButton()


            ' Load data into the IsNewRecord control.
            IsNewRecord = True
            ' IsCreated marks a record that exists in the database; for such a record its key is
            ' stored as XML in RecordUniqueId, so later LoadData calls and Delete can find the
            ' same row.
            If Me.DataSource.IsCreated Then
                IsNewRecord = False
                
                If Not DataSource.GetID() Is Nothing Then
                    RecordUniqueId = DataSource.GetID().ToXmlString()
                End If
            End If
            Dim skipBecauseAllValuesAreNull As Boolean = False
            
        End Sub

        
        ' ApplicantIDDropDownList Setter with lookup enabled.
        '     If the record is not created yet, the value is taken from the URL.
        '     Set selecteditem of dropdownlist to selected value
        Public Overridable Sub SetApplicantID() 
           
            ' Populate the dropdownlist items. If it is pending insert, use url parameter value.

            Dim selectedValue As String = Nothing
            
            ' A saved record supplies its own ApplicantID as the value to preselect.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                selectedValue = Me.DataSource.ApplicantID.ToString()
            Else
                
                              
                ' A record not yet saved takes the applicant from the URL parameter "ApplicantID",
                ' evaluated as a formula; an empty result means the placeholder stays selected.
                Dim testExpression As String = "URL(""ApplicantID"")"
                selectedValue = EvaluateFormula(testExpression)
            
            End If
            
            ' The list is filled with up to 100 applications and then the selectedValue is
            ' applied; see PopulateApplicantIDDropDownList.
            PopulateApplicantIDDropDownList(selectedValue, 100) 
        End Sub
        
        
         ' DateLeftTextBox Setter
         Public Overridable Sub SetDateLeft()
        
            ' Adds a client-side keyup formatter that takes the current culture's short date
            ' pattern with single quotes removed and lowercased; for example "M/d/yyyy" becomes
            ' "m/d/yyyy". Removing quotes keeps the pattern from closing the JavaScript string
            ' literal early.
            Me.DateLeft.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() &"')")

            ' DateLeftSpecified is false for a new record or a null column; the column's default
            ' value is then formatted with the column's own Format, so the box never shows text
            ' left over from an earlier bind.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateLeftSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
                Me.DateLeft.Text = formattedValue
                
            Else
                ' the DataSource is a new record that did not specify any values.
                 Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
                
            End If
            
            ' The TextChanged handler is attached here as well as in Control_Load.
            AddHandler Me.DateLeft.TextChanged, AddressOf Me.DateLeft_TextChanged
            
              
        End Sub
        
        
        ' DateStartedTextBox Setter
         Public Overridable Sub SetDateStarted()
        
            ' Same culture-based keyup date formatting as SetDateLeft, applied to the start date
            ' box.
            Me.DateStarted.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() &"')")

            ' A saved value is shown formatted by the record; otherwise the column default,
            ' formatted the same way as on the record path.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateStartedSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
                Me.DateStarted.Text = formattedValue
                
            Else
                ' the DataSource is a new record that did not specify any values.
                 Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
                
            End If
            
            ' Attaches the TextChanged handler, as SetDateLeft does for its box.
            AddHandler Me.DateStarted.TextChanged, AddressOf Me.DateStarted_TextChanged
            
              
        End Sub
        
        
        ' EmployerLocationTextBox Setter
         Public Overridable Sub SetEmployerLocation()

            ' Plain text column: a saved value is formatted by the record, otherwise the column
            ' default is formatted and shown.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
                Me.EmployerLocation.Text = formattedValue
                
            Else
                ' the DataSource is a new record that did not specify any values.
                 Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
                
            End If
            
            ' Attaches the TextChanged handler for this box, matching the other field setters.
            AddHandler Me.EmployerLocation.TextChanged, AddressOf Me.EmployerLocation_TextChanged
            
              
        End Sub
        
        
        ' EmployerNameTextBox Setter
         Public Overridable Sub SetEmployerName()

            ' Same specified-or-default rule as the other text fields, applied to the employer
            ' name.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
                Me.EmployerName.Text = formattedValue
                
            Else
                ' the DataSource is a new record that did not specify any values.
                 Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
                
            End If
            
            AddHandler Me.EmployerName.TextChanged, AddressOf Me.EmployerName_TextChanged
            
              
        End Sub
        
        
        ' JobTitleTextBox Setter
         Public Overridable Sub SetJobTitle()

            ' Same specified-or-default rule, applied to the job title.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobTitleSpecified Then
                
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
                Me.JobTitle.Text = formattedValue
                
            Else
                ' the DataSource is a new record that did not specify any values.
                 Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
                
            End If
            
            AddHandler Me.JobTitle.TextChanged, AddressOf Me.JobTitle_TextChanged
            
              
        End Sub
        

      
        ''' <summary>
        ''' Empty label hooks; DataBind calls each one so derived classes can set label text without
        ''' overriding DataBind.
        ''' </summary>
        Public Overridable Sub SetApplicantIDLabel() 
        End Sub
        
        Public Overridable Sub SetDateLeftLabel() 
        End Sub
        
        Public Overridable Sub SetDateStartedLabel() 
        End Sub
        
        Public Overridable Sub SetEmployerLocationLabel() 
        End Sub
        
        Public Overridable Sub SetEmployerNameLabel() 
        End Sub
        
        Public Overridable Sub SetJobTitleLabel() 
        End Sub
        

        ''' <summary>
        ''' Empty hook for resetting the control's inputs; nothing in this class calls it.
        ''' </summary>
        Public Overridable Sub ResetControl() 
        End Sub

          
        ''' <summary>
        ''' Core of every EvaluateFormula overload: it fills a FormulaEvaluator with the given
        ''' variables and a data source, evaluates, and returns "" for a Nothing result, an applied
        ''' format when one is asked for, or else the result's ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' A caller may pass a reused evaluator; without one a fresh evaluator is made for this
            ' call alone.
            If (e Is Nothing) Then
                e = New FormulaEvaluator(Nothing)
            End If
            
            ' Clear all variables
            e.Variables.Clear()
            
            ' Set all variables used in expression
            If (Not variables Is Nothing) Then    
                ' Copies each caller variable into the evaluator after the Clear above, so values
                ' from an earlier call on a reused evaluator never leak in; keys come from one
                ' IDictionary, so they are unique.
                Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While (enumerator.MoveNext())
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If   
            
            ' With no explicit record the formula sees this control's current DataSource, so field
            ' references resolve against the bound employment history row.
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = MyBase.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
             End If
            
            e.CallingControl = Me
            
            Dim res As Object = e.Evaluate(formula)
            ' A Nothing result becomes an empty string, so callers such as SetApplicantID always
            ' receive a string.
            If (res Is Nothing) Then
                Return ""
            End If
            
            ' The format argument is skipped when the formula already calls Format(; for example
            ' formula "Format(x, 'n2')" with format "c" returns the evaluator's own text
            ' unchanged.
            If Not String.IsNullOrEmpty(format) Then    
               'to apply format only if original formula is not already in a format.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                  Return BaseFormulaUtilsGEN.Format(res, format)
                End If
            End If
                  
            Return res.ToString()     
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' Each shorter overload forwards to the six-argument form, filling the missing
            ' arguments with Nothing, which means the current DataSource, no format, no variables
            ' and a new evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Variables, includeDS, Nothing)
        End Function   
              
            
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Variables, True, Nothing)
        End Function   
              
            
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function   
              
            
        ''' <summary>
        ''' Overload for callers that reuse one evaluator across several formulas with their own
        ''' variables; no format is applied.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function   
              
            
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function   
              
            
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function   
              
            
        ''' <summary>
        ''' Single-argument form used by SetApplicantID to read the URL parameter.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function   
              
            
        ''' <summary>
        ''' Empty hook called at the start of PreRender inside the transaction; derived classes can
        ''' register postback controls here.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
            
        End Sub

        ''' <summary>
        ''' This function is used to save the data from the form to the database
        ''' </summary>
        ''' <remarks></remarks>

        Public Overridable Sub SaveData() 

            ' First load the record based on the unique Url
            LoadData()

            ' Validate the data before saving
            Validate()

            ' Read data from UI and update the underlying record
            GetUIData()
            
            ' Save the record to the database
            If DataSource.IsAnyValueChanged Then
               ' LoadData ran first so the UI values are parsed onto the stored record (or onto a
               ' new one); Save is called only when parsing changed at least one column.
               DataSource.Save()
            End If
            ' Both flags are set even when nothing was saved, so the next PreRender rebinds even
            ' on a page refresh.
            DataChanged = True
            ResetData = True
        End Sub

        ''' <summary>
        ''' This sub-routine is used to read the data entered by the
        ''' user and set the values in the database record.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub GetUIData() 
            
            
            ' Every editable field is parsed back into the DataSource in this fixed order; a
            ' derived class that adds a field must add its Get call here.
            Me.GetApplicantID() 
            Me.GetDateLeft() 
            Me.GetDateStarted() 
            Me.GetEmployerLocation() 
            Me.GetEmployerName() 
            Me.GetJobTitle() 
        End Sub
          
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetApplicantID()            
                  
            ' The dropdown's selected value is read through MiscUtils against the page request and
            ' parsed into the ApplicantID column.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicantID), EmploymentHistoryTable.ApplicantID)
        End Sub
        
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetDateLeft()            
                  
            ' The raw text is parsed by the DateLeft column definition, so it has to follow a
            ' format that column accepts.
            Me.DataSource.Parse(Me.DateLeft.Text, EmploymentHistoryTable.DateLeft)
        End Sub
        
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetDateStarted()            
                  
            ' Same parsing rule as GetDateLeft, applied to the start date.
            Me.DataSource.Parse(Me.DateStarted.Text, EmploymentHistoryTable.DateStarted)
        End Sub
        
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetEmployerLocation()            
                  
            ' Free text is parsed by the EmployerLocation column definition and stored on the
            ' DataSource.
            Me.DataSource.Parse(Me.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
        End Sub
        
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetEmployerName()            
                  
            ' Free text is parsed by the EmployerName column definition.
            Me.DataSource.Parse(Me.EmployerName.Text, EmploymentHistoryTable.EmployerName)
        End Sub
        
         ' Parse sets the value entered here in the DataSource.  
         Public Overridable Sub GetJobTitle()            
                  
            ' Free text is parsed by the JobTitle column definition.
            Me.DataSource.Parse(Me.JobTitle.Text, EmploymentHistoryTable.JobTitle)
        End Sub
        
            
        ''' <summary>
        ''' Builds the lookup filter from the URL: it reads the "EmploymentHistory" parameter,
        ''' decrypts it and filters ID0 by it, returning Nothing when no key is present.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            Dim hasFilters As Boolean = False
    
            ' Clears any inner filter on the table's Instance so a filter set elsewhere cannot
            ' narrow this key lookup.
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
        
    
            Dim wc As WhereClause = New WhereClause()
      
            ' Read the record key from the URL
                                
            Dim key As String = Me.Page.Request.QueryString("EmploymentHistory")
            ' No parameter means no existing row to edit; LoadData then binds a new record.
            If key Is Nothing OrElse key.Trim = "" Then
                Return Nothing
            End If
            
            ' The key travels encrypted and is decrypted by the page; a result that is empty or
            ' Nothing is treated the same as a missing key.
            key = Me.Page.Decrypt(key)
            
            If key Is Nothing OrElse key.Trim = "" Then
                Return Nothing
            End If
            
            ' The decrypted key is kept in session under a name specific to this page.
            HttpContext.Current.Session("QueryString in Add-EmploymentHistory-Mobile") = key
                        
            ' check if the primary key in the URL is in XML form
            If KeyValue.IsXmlKey(key) Then                
                ' parse the Primary Key value
                Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(key)
                
                ' XML keys are parsed into a KeyValue and only their ID0 part is compared; for
                ' example a composite key still filters on ID0 alone.
                wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(EmploymentHistoryTable.ID0))
            Else
                ' A non-XML key is compared with ID0 as plain text.
                wc.iAND(EmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, key)
            End If
                    
            Return wc
          
        End Function

        
       
        ''' <summary>
        ''' Search overload that clears the inner filter and returns an empty where clause; its
        ''' search arguments are not read.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

        
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
        
    
            Dim wc As WhereClause = New WhereClause()
             
            Dim isLikeClauseAdded As Boolean = False
                          
            Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")
                          
            
            Return wc
         
        End Function
        
        ''' <summary>
        ''' Convenience overload that keeps HTML in both strings by passing stripHTML False.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
           
                Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
            
        End Function
        
        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the type-ahead mode, cuts it to a
        ''' snippet of about columnLength characters placed as AutoTypeAheadDisplayFoundText asks,
        ''' and adds it to resultList. It returns True only when a new, non-empty snippet was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
           
            ' With stripHTML set, both strings are converted to plain text first so markup neither
            ' hides nor fakes a match.
            If (stripHTML) Then
                prefixText =  BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' Position of the prefix in the item using current-culture uppercasing, or -1 when
            ' absent; for example prefix "ann" in "Mary Anne" gives 5.
            Dim indexOfPrefix As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim originalItem As String = ""
            Dim prefixFound As Boolean = False
            Dim wordsStartingWithSearchText As Boolean = False
            
            Dim wordSearchExpr As Regex
            ' For word-start mode when the prefix is not at position 0,
            ' AutoTypeAheadWordSeparators is used as a raw regex fragment in front of the escaped
            ' prefix. The match index points at the separator, not at the prefix; for example
            ' separators "[ ,]" with "Mary Anne" gives 4.
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfPrefix <> 0) Then
                
                wordSearchExpr = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                
                If (wordSearchExpr.IsMatch(resultItem)) Then
                    indexOfPrefix = (wordSearchExpr.Match(resultItem)).Index
                    wordsStartingWithSearchText = True 
                End If
                
                'when the search string is preceded by punctuation marks.
                If indexOfPrefix >= 0 AndAlso (resultItem(indexOfPrefix).ToString <> " ") Then

                    wordSearchExpr = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
                    If (wordSearchExpr.IsMatch(resultItem)) Then
                        indexOfPrefix = (wordSearchExpr.Match(resultItem)).Index
                        wordsStartingWithSearchText = True 
                    End If
                End If
            End If
            
            ' An item is kept only when the prefix starts it, a word-start match was found, or the
            ' mode is "anywhereinstring"; otherwise nothing is added and False is returned.
            If (indexOfPrefix = 0 Or wordsStartingWithSearchText Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            
                ' "atbeginningofmatchedstring" shows text from the match onward. In anywhere mode
                ' the start first moves back to the beginning of the word holding the match; for
                ' example "hns" in "Mary Johnson" moves from 7 to 5.
                If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    Dim wordBeginSearchExpr As Regex
                    Dim indexOfWordBeginning As Integer
                    
                    wordBeginSearchExpr = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
                    If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso wordBeginSearchExpr.IsMatch(resultItem)) Then
                        
                        indexOfPrefix = (wordBeginSearchExpr.Match(resultItem)).Index
                        wordsStartingWithSearchText = True 
                    End If
                    
                    ' A tail that fits is shown whole from the start index; a longer one is cut at
                    ' whole words. For example, length 40, start 10 and columnLength 25 gives 30 >
                    ' 25, so the range 10 to 35 is passed forward.
                    If (Len(resultItem) - indexOfPrefix <= columnLength) Then
                        
                        If (indexOfPrefix = 0) Then
                            originalItem = resultItem
                        Else
                            originalItem = resultItem.Substring(indexOfPrefix)
                        End If
                    Else
                        originalItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix, indexOfPrefix + columnLength, StringUtils.Direction.Forward)
                    End If
                
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                    
                    ' CInt rounds halves to even, so columnLength 25 gives halfColumnLength 12 and
                    ' columnLength 30 gives 15.
                    Dim halfColumnLength As Integer = CInt(columnLength / 2)
                    ' Items no longer than columnLength are shown whole, so no centering is
                    ' needed.
                    If (Len(resultItem) <= columnLength) Then
                        originalItem = resultItem
                    Else
                        ' A match near the end shows the last columnLength characters, and a match
                        ' within halfColumnLength of the start shows the first columnLength. Otherwise
                        ' the window starts halfColumnLength before the match.
                        If (indexOfPrefix + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - indexOfPrefix) < halfColumnLength Then
                            originalItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        ElseIf (indexOfPrefix <= halfColumnLength) Then
                            originalItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            ' Worked case: length 100, columnLength 30, halfColumnLength 15 and a
                            ' 3-character match at 50 fail both earlier tests, so the window 35 to
                            ' 65 is trimmed to whole words in both directions.
                            originalItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - halfColumnLength, indexOfPrefix - halfColumnLength + columnLength, StringUtils.Direction.Both)
                        End If
                        
                    End If
                    
                ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                  
                    ' The end point moves to the first whitespace after the end of the match, or to the
                    ' end of the string. The text shown is at most columnLength characters ending
                    ' there.
                    Dim wordEndSearchExpr As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    ' "atendofmatchedstring" first finds the prefix again, case-insensitively,
                    ' from the computed start (clamped to 0 when the start is -1).
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfPrefix, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' The end of the match is the prefix's end, but at least one past the start;
                    ' when the prefix is not found it is start + 1.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfPrefix + 1) Else endOfMatch = indexOfPrefix + 1
                    ' For example "Mary Johnson Lee" with prefix "john" has its match end at 9;
                    ' the next whitespace is at 12, so the cut point becomes 12 and, with
                    ' columnLength 25, "Mary Johnson" is shown.
                    If (wordEndSearchExpr.IsMatch(resultItem, endOfMatch)) Then
                        indexOfPrefix = wordEndSearchExpr.Match(resultItem, endOfMatch).Index
                    Else
                        indexOfPrefix = resultItem.Length
                    End If
                    ' Keeps the cut point within the string so Substring and the whole-word helper
                    ' get a valid range.
                    If (indexOfPrefix > Len(resultItem)) Then
                        indexOfPrefix = Len(resultItem)
                    End If
                    
                    ' A cut point within columnLength shows everything before it; otherwise the
                    ' last columnLength characters before it are trimmed to whole words.
                    If (indexOfPrefix <= columnLength) Then
                        originalItem = resultItem.Substring(0, indexOfPrefix)
                    Else
                        originalItem = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - columnLength, indexOfPrefix, StringUtils.Direction.Backward)
                    End If
                 
                End If

                ' Trimming to whole words can drop the prefix from the snippet; such items are
                ' rejected so suggestions always contain the typed text.
                Dim indexOf As Integer = originalItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If indexOf < 0 Then 
                  Return False
                End If
                
                ' The snippet is cut at the first line break (CRLF or LF) at or after the match,
                ' so a multi-line value shows only the line holding the match.
                Dim newLineRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim nIndex1 As Integer = -1
                If (newLineRegex.IsMatch(originalItem, indexOf)) Then
                    nIndex1 = (newLineRegex.Match(originalItem, indexOf)).Index
                End If
                If nIndex1 > -1 Then
                    originalItem = originalItem.Substring(0, nIndex1)
                End If
            
                ' A right-to-left search from the match finds the last line break before it, and
                ' everything through that break is dropped. For example "Line1", CRLF, "John" with
                ' prefix "John" keeps only "John".
                Dim newLineReverseRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim nIndex2 As Integer = -1
                If (newLineReverseRegex.IsMatch(originalItem, indexOf)) Then
                    nIndex2 = (newLineReverseRegex.Match(originalItem, indexOf)).Index
                End If
                If (nIndex2 > -1) Then
                    originalItem = originalItem.Substring(nIndex2 + (newLineReverseRegex.Match(originalItem, indexOf)).Length)
                    
                End If
            
                ' Empty snippets and ones already in resultList are not added, and the function
                ' then reports False even though the item matched.
                If (Not String.IsNullOrEmpty(originalItem)) AndAlso (Not resultList.Contains(originalItem)) Then
                    resultList.Add(originalItem)
                    prefixFound = True
                End If 
            End If
            Return prefixFound
            
        End Function
                
        ''' <summary>
        ''' Validates the data before saving.  The developer can override this function
        ''' to perform the extra data validation.  However, the base function should be
        ''' called by it before performing other checks.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Validate() 
            ' The Validate() function is where you should put in your code to
            ' validate the data prior to saving.
        
        
        End Sub
        
        ''' <summary>
        ''' This function is used to delete the selected record from the database table
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Delete()

               ' A record never saved has nothing to delete.
               If IsNewRecord Then
                    Return
                End If
      
                ' RecordUniqueId holds the XML key written by DataBind for a saved record and is
                ' parsed back into the primary key to delete.
                Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
                                
                Business.EmploymentHistoryTable.DeleteRecord(pkValue)
                
        End Sub

#End Region

#Region "Generated code for supporting functions"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' This function is called just before the page data is rendered on the screen.
            ' Since you might have made changes to the data source in the Load event of the
            ' page, you might want to rebind the data to the UI controls.  However, rebinding
            ' the data to the primary UI controls on the page would undo any changes the end
            ' user has made on the screen.  Therefore, this function only rebinds the data
            ' to the secondary user interface controls such as lookup boxes.
            
            Try
                    ' LoadData and DataBind run inside one database transaction, and the Finally
                    ' block ends it even when they throw.
                    BaseClasses.Utils.DbUtils.StartTransaction
                    Me.RegisterPostback()

                    ' Rebinding is skipped after an error, so the user's input and messages stay
                    ' on screen, and on a plain page refresh when no save or reset happened.
                    If Me.Page.ErrorOnPage OrElse  (Me.Page.IsPageRefresh AndAlso Not DataChanged AndAlso Not ResetData) Then
                       'DO NOTHING
                       
                    Else
                        ' This sets the page variables, such as WhereClause, using the saved
                        ' state of the page in the session.
                   
                        Me.LoadData()
                        Me.DataBind()
                    End If
                    
            Catch ex As Exception
                ' Any failure is shown to the user as a script alert instead of propagating and
                ' breaking the page.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
        ''' Restores IsNewRecord and CheckSum that SaveViewState wrote; empty entries leave the
        ''' current values as they are.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object) 
            MyBase.LoadViewState(savedState)
        
            ' The variable holds the IsNewRecord text ("True" or "False") written by
            ' SaveViewState, which Boolean.Parse reads back.
            Dim dynamicFilterClause As String = CType(ViewState("IsNewRecord"), String)
            If (Not dynamicFilterClause Is Nothing) AndAlso (Not dynamicFilterClause.Trim = "") Then
                Me.IsNewRecord = Boolean.Parse(dynamicFilterClause)
            End If

            ' The checksum is kept for concurrency checks and restored only when it is non-blank.
            Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
            If (Not checkSumValue Is Nothing) AndAlso (Not checkSumValue.Trim = "") Then
                Me.CheckSum = checkSumValue
            End If
            
        End Sub

        Protected Overrides Function SaveViewState() As Object
        
            ' Both values are written to ViewState before the base call serializes it, so they go
            ' out with this response.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
        
            Return MyBase.SaveViewState()
        End Function
        
        ''' <summary>
        ''' Empty hook for configuring the Cancel button during DataBind.
        ''' </summary>
        Public Overridable Sub SetCancelButton()
       
                
        End Sub
        
        ''' <summary>
        ''' Filter for the applicant list; it adds no conditions, so every application is a
        ''' candidate; a derived class can override it to narrow the list.
        ''' </summary>
        Public Overridable Function CreateWhereClause_ApplicantIDDropDownList() As WhereClause
             
            Dim wc As New WhereClause()
                    
            Return wc
            
        End Function
         
        ''' <summary>
        ''' Rebuilds the applicant list: a placeholder first, then up to maxItems applications
        ''' sorted by last name and first name, each labelled with a display text, and finally
        ''' selectedValue is selected by value, by text, or by a direct lookup.
        ''' </summary>
        Protected Overridable Sub PopulateApplicantIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
            
            
            ApplicantID.Items.Clear()
            ' The placeholder is always item 0 and carries the value "--PLEASE_SELECT--", so an
            ' unselected list posts that value instead of an ID.
            ApplicantID.Items.Insert(0, new ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            
            Dim wc As WhereClause = CreateWhereClause_ApplicantIDDropDownList()
                
            ' Applications are sorted by last name, then first name, so batches come back in a
            ' stable order.
            Dim orderByList As OrderBy = New OrderBy(false, false)
            orderByList.Add(ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
            orderByList.Add(ApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)
           
            Dim appParams As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            Dim recCount As Integer = 0

            Dim records() As ApplicationsRecord = Nothing
            Dim rec As ApplicationsRecord = Nothing
            Dim fe As FormulaEvaluator = New FormulaEvaluator(Nothing)
            Dim value As String
            Dim displayText As String
            Dim exists As Boolean
        
           ' RunQuery false on the filter skips loading, leaving only the placeholder before
           ' selection is applied.
           If wc.RunQuery Then
            
                Dim iTempStartIndex As Integer = 0
                
                Dim arrDisplayCols As ArrayList = New ArrayList()
               
                
                Do
                
                    ' Fetches a batch of up to maxItems applications; iTempStartIndex goes up by
                    ' one after each batch.
                    records = ApplicationsTable.GetRecords(wc, orderByList, iTempStartIndex, maxItems)
                    
                    For Each rec In records   
                     
                        value = Nothing
                        displayText = Nothing
                    
                        ' Rows with no ID0 are skipped and not counted, because the ID is the
                        ' item's value.
                        If (rec.ID0Specified) Then
                                value = rec.ID0.ToString()
                                           
                                ' Once maxItems items are added, or the ID is already listed, the
                                ' row is skipped; the rest of the batch is still looped over.
                                exists = recCount >= maxItems OrElse Me.ApplicantID.Items.FindByValue(value) IsNot Nothing
                                
                                If exists Then
                                    Continue For
                                End If                     
                                         
                                ' When ApplicantID is an expandable foreign key set to display as
                                ' another field, that field's text is used; otherwise, or when it
                                ' is empty, the formatted ID0 is used, and when that is blank the
                                ' raw value.
                                Dim isFKADisplayFieldReference As Boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
                                       
                                If isFKADisplayFieldReference AndAlso   BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                                    displayText =  BaseEmploymentHistoryTable.GetDFKA(rec, BaseEmploymentHistoryTable.ApplicantID)
                                End If
                                 
                                If (Not isFKADisplayFieldReference)  Or String.IsNullOrEmpty(displayText) Then
                                    displayText = rec.Format(ApplicationsTable.ID0)                             
                                End If  
                                    
                                If displayText Is Nothing OrElse displayText.Trim = "" Then
                                     displayText = value
                                End If                    
                               
                                If IsNothing(displayText) Then
                                    displayText = ""
                                End If
                                 
                                displayText = displayText.Trim()
                                
                                ' Labels are capped at 50 characters plus "..."; for example a
                                ' 60-character label becomes 53 characters.
                                If (displayText.Length > 50) Then
                                    displayText = displayText.Substring(0, 50) & "..."
                                End If
                                
                                ' When two applications share a label, both get an " (ID value)"
                                ' suffix with the value capped at 38 characters. The label is also
                                ' stored in arrDisplayCols, so a third row with the same text is
                                ' suffixed even though the first item was already renamed and
                                ' FindByText no longer finds it.
                                Dim existingitem As ListItem = ApplicantID.Items.FindByText(displayText)
                                If Not IsNothing(existingitem) Then
                                    arrDisplayCols.Add(displayText)
                                    
                                    If Not String.IsNullOrEmpty(existingitem.Value) Then
                                        existingitem.Text = displayText + " (ID " + existingitem.Value.Substring(0, System.Math.Min(existingitem.Value.Length,38)) + ")"
                                    End If
                                End If
                               
                                Dim item As ListItem = new ListItem(displayText, value)
                                ApplicantID.Items.Add(item)
                                                                
                                If arrDisplayCols.Contains(displayText) Then
                                    If Not String.IsNullOrEmpty(value) Then
                                        item.Text = displayText + " (ID " + value.Substring(0, System.Math.Min(value.Length,38)) + ")"
                                    End If
                                End If
                             
                                ' Only items actually added count toward maxItems.
                                recCount = recCount + 1
                        End If
                    Next
                                   
                    iTempStartIndex = iTempStartIndex + 1
                    
                Loop While records.Length = maxItems AndAlso recCount < maxItems  
            
            End If  
            
            ' An empty selectedValue leaves the placeholder selected.
            If Not selectedValue Is Nothing AndAlso ( Not ( selectedValue.Trim() = "" )) Then
                If Not MiscUtils.SetSelectedValue(Me.ApplicantID, selectedValue) Then
                    ' If the value is not matched as an item value or as display text, for example
                    ' an applicant outside the first maxItems, the single application with that
                    ' ID0 is queried and inserted as the selected item.
                    If Not MiscUtils.SetSelectedDisplayText(Me.ApplicantID, selectedValue) Then
                    
                        Dim cf As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                        Dim wc2 As WhereClause = New WhereClause()
                        cf.AddFilter(New ColumnValueFilter(ApplicationsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
                        wc2.AddFilter(cf, CompoundFilter.CompoundingOperators.And_Operator)                                      
                               
                        Dim recs() As ApplicationsRecord = Nothing
                    
                        ' Errors in this fallback lookup are swallowed, so the list stays as built
                        ' above.
                        Try
                            recs = ApplicationsTable.GetRecords(wc2, New OrderBy(false, false), 0, 1)
                    
                            Dim fVals As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
           
                            If Not recs Is Nothing AndAlso recs.Length = 1 Then
                        
                                Dim rec2 As ApplicationsRecord  = recs(0)
                                Dim value2 As String = Nothing
                                Dim displayText2 As String = Nothing
                          
                                If (rec2.ID0Specified) Then
                                    value2 = rec2.ID0.ToString()
                           
                                    Dim isFKADisplayFieldReference2 As Boolean =  EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
                                       
                                    If isFKADisplayFieldReference2 AndAlso   BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                                        displayText2 = BaseEmploymentHistoryTable.GetDFKA(rec2, BaseEmploymentHistoryTable.ApplicantID)
                                    End If
                 
                                    ' The same display text rule as the main loop, without
                                    ' truncation or ID suffix.
                                    If (Not isFKADisplayFieldReference2) Or String.IsNullOrEmpty(displayText2) Then
                                            displayText2 = rec2.Format(ApplicationsTable.ID0)                             
                                    End If         
                                    
                                    If displayText2 Is Nothing OrElse displayText2.Trim = "" Then
                                        displayText2 = value2
                                    End If
                                    MiscUtils.ResetSelectedItem(ApplicantID, new ListItem(displayText2, value2))
                             
                                End If 
                            End If
                        Catch
                        End Try
                    End If
                End If
            End If
     
           
        End Sub

        ''' <summary>
        ''' Provides the customization for handling any of the generated buttons in the template.
        ''' </summary>
        ''' <param name="sender">The Button object.</param>
        ''' <param name="args">Any ImageClickEventArgs from the image.</param>
        ''' <remarks></remarks>
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            ' Closes the popup when opened as one, and otherwise returns to the previous page;
            ' nothing is saved.
            Dim shouldRedirect As Boolean = True
            Dim shouldRedirectErrMsg As String = ""
            Try
                ' In Visual Basic a missing request value compares equal to "", so only a
                ' non-empty "target" parameter takes the popup path.
                If (Me.Page.Request("target") <> "") Then
                    shouldRedirect = False
                    ' In a popup, a startup script calls closePopupPage() instead of redirecting.
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If     
                 
    
            Catch ex As Exception
                ' On failure there is no redirect, and ErrorOnPage is set so PreRender does not
                ' rebind over the user's input.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
            
                 
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            
                
            End Try
            
            If (shouldRedirect) Then
                ' Control state is saved to session before RedirectBack so the previous page can
                ' restore it.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.RedirectBack()
            End If
        End Sub
        
       
        ''' <summary>
        ''' Provides the code for the SelectedIndexChanged of the ApplicantID
        ''' </summary>
        ''' <param name="sender">The ApplicantID object.</param>
        ''' <param name="args">The SelectedIndexChange event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub ApplicantID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Reads a value and display text that were put in session under keys built from the
            ' dropdown's ClientID; in Visual Basic a missing entry equals "", so the block runs
            ' only when both are present.
            Dim value As String = CType(Me.Page.Session(Me.ApplicantID.ClientID & "_SelectedValue"), String)
            Dim selectedText As String = CType(Me.Page.Session(Me.ApplicantID.ClientID & "_SelectedDisplayText"), String)
            If selectedText <> "" AndAlso value <> "" Then
                ' The item is added and selected as the last entry, and both session keys are
                ' removed so the pair is used only once.
                Me.ApplicantID.Items.Add(new ListItem(selectedText, value))
                Me.ApplicantID.SelectedIndex = Me.ApplicantID.Items.Count - 1
                Me.Page.Session.Remove(Me.ApplicantID.ClientID & "_SelectedValue")                      
                Me.Page.Session.Remove(Me.ApplicantID.ClientID & "_SelectedDisplayText")               
            End If
        End Sub
         
       
        ''' <summary>
        ''' Provides the code for the TextChanged of the DateLeft TextBox
        ''' </summary>
        ''' <param name="sender">The DateLeft object.</param>
        ''' <param name="args">The TextChanged event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub DateLeft_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
        End Sub 
        
       
        ''' <summary>
        ''' Provides the code for the TextChanged of the DateStarted TextBox
        ''' </summary>
        ''' <param name="sender">The DateStarted object.</param>
        ''' <param name="args">The TextChanged event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub DateStarted_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
        End Sub 
        
       
        ''' <summary>
        ''' Provides the code for the TextChanged of the EmployerLocation TextBox
        ''' </summary>
        ''' <param name="sender">The EmployerLocation object.</param>
        ''' <param name="args">The TextChanged event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub EmployerLocation_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
        End Sub 
        
       
        ''' <summary>
        ''' Provides the code for the TextChanged of the EmployerName TextBox
        ''' </summary>
        ''' <param name="sender">The EmployerName object.</param>
        ''' <param name="args">The TextChanged event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub EmployerName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
        End Sub 
        
       
        ''' <summary>
        ''' Provides the code for the TextChanged of the JobTitle TextBox
        ''' </summary>
        ''' <param name="sender">The JobTitle object.</param>
        ''' <param name="args">The TextChanged event arguments.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub JobTitle_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            
        End Sub 
        
  
#Region "Properties"

        
        ''' <summary>
        ''' Hashtable kept on the control; it starts empty and nothing in this class reads or writes
        ''' it.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
        
            Get
        
                Return _PreviousUIData
            
            End Get
        
            Set(ByVal value As Hashtable)
        
                _PreviousUIData = value
             
            End Set
        
        End Property
        
        Dim _PreviousUIData As Hashtable = New Hashtable()    

        ''' <summary>
        ''' Stored in ViewState, so the record key set in DataBind survives postbacks and is read
        ''' first by LoadData, GetRecord and Delete.
        ''' </summary>
        Public Property RecordUniqueId() As String 

            Get 
                Return ViewState("BaseEmploymentHistoryRecordControl_Rec")
            End Get 
            Set(ByVal value As String) 
                ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
            End Set
        End Property
        
        ''' <summary>
        ''' Typed view of the base class's _DataSource; the getter casts, so a record of another
        ''' type set through the base would fail here.
        ''' </summary>
        Public Shadows Property DataSource As EmploymentHistoryRecord
            Get
                Return CType(MyBase._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
                Me._DataSource = value
            End Set
        End Property
         
        ''' <summary>
        ''' Checksum for concurrency checks; it round-trips through ViewState via SaveViewState and
        ''' LoadViewState.
        ''' </summary>
        Private _checkSum As String
        'This variable stores the ckecksum for concurrency issues
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property
        
        'variables for Paged Data Model
        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
    
        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property
    
        Private _PageSize As Integer
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property
    
        Private _TotalRecords As Integer
        ''' <summary>
        ''' Setting TotalRecords also recomputes TotalPages by rounding up, for example 45 records
        ''' at PageSize 10 gives 5 pages; with PageSize 0 TotalPages is left unchanged.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                If PageSize > 0 Then
                    TotalPages = CInt(System.Math.Ceiling(value / PageSize))
                End If

                _TotalRecords = value
            End Set
        End Property
        ' Variable used to indicate if "last page" button was clicked
        ' If "last page" button is clicked we don't know how many records there are.
        ' But we know that we are in last page
        Private _DisplayLastPage As Boolean     
        Public Property DisplayLastPage() As Boolean      
            Get
                Return _DisplayLastPage
            End Get    
            Set (ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
  
        ' Create properties for all buttons, events and image buttons
        Public ReadOnly Property ApplicantID() As DropDownList
            Get
                ' Each access searches the control tree by ID again; when no control has that ID
                ' the property yields Nothing.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), DropDownList)
            End Get
        End Property
         
        Public ReadOnly Property ApplicantIDLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), Literal)
            End Get
        End Property
        
        Public ReadOnly Property CancelButton() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
            End Get
        End Property      
        
        Public ReadOnly Property DateLeft() As TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), TextBox)
            End Get
        End Property
         
        Public ReadOnly Property DateLeftLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), Literal)
            End Get
        End Property
        
        Public ReadOnly Property DateStarted() As TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), TextBox)
            End Get
        End Property
         
        Public ReadOnly Property DateStartedLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), Literal)
            End Get
        End Property
        
        Public ReadOnly Property EmployerLocation() As TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), TextBox)
            End Get
        End Property
         
        Public ReadOnly Property EmployerLocationLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), Literal)
            End Get
        End Property
        
        Public ReadOnly Property EmployerName() As TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), TextBox)
            End Get
        End Property
         
        Public ReadOnly Property EmployerNameLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), Literal)
            End Get
        End Property
        
        Public ReadOnly Property JobTitle() As TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), TextBox)
            End Get
        End Property
         
        Public ReadOnly Property JobTitleLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), Literal)
            End Get
        End Property
               
            
        Public ReadOnly Property Title() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
            End Get
        End Property
        
#End Region

#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Narrows Page to BaseApplicationPage so members such as Decrypt, ErrorOnPage and
        ''' RedirectBack can be used; a host page of another type makes this cast throw.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property
    
#End Region
  
#Region "Overridden functions"
   
        ''' <summary>
        ''' Redirect URLs are expanded by the page with this control as context, so placeholders can
        ''' refer to its record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        ''' <summary>
        ''' GetRecord failures are swallowed; rec stays Nothing only when GetRecord threw or
        ''' returned Nothing.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            
            Dim rec As EmploymentHistoryRecord = Nothing
            
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            
            ' A URL with "{" placeholders needs a record to fill them in, so a localized error is
            ' thrown instead of leaving them unexpanded.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
               ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
            
        End Function
       
        Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            
            Dim rec As EmploymentHistoryRecord = Nothing 
            
            Try 
                rec = Me.GetRecord()  
            Catch ex As Exception
            End Try
            
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
               ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
                       
            
            ' True uses the four-argument form; False passes False explicitly, which leaves
            ' session values out.
            If includeSession then  
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
            
        End Function
        
        ''' <summary>
        ''' Never returns Nothing. Without a DataSource or a kept RecordUniqueId it returns a new
        ''' unsaved record that is not stored on the control.
        ''' </summary>
        Public Overridable Function GetRecord() As EmploymentHistoryRecord

            ' If the Data Source is already defined then return it directly
            
            If Not Me.DataSource Is Nothing Then 
                Return Me.DataSource 
            End If
            ' Mirrors the first branch of LoadData but returns the fetched record without storing
            ' it on the control.
            If Not RecordUniqueId Is Nothing AndAlso (Not ( RecordUniqueId.Trim() = "" )) Then
                Return EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Return New EmploymentHistoryRecord()

        End Function    
            
#End Region

End Class

#End Region

#Region "Section 2 : Implement your table specific functionality here."

    ' All your customization code goes in EmploymentHistoryRecordControl, which
    ' is derived from the Generated Base class BaseEmploymentHistoryRecordControl.
    ' Any changes to the db schema can overwrite the BaseEmploymentHistoryRecordControl code, 
    ' but your derived class will not be affected.
 

#End Region

End Namespace
