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
Imports System.Text.RegularExpressions


#End Region

  
Namespace Controls.Edit_JobOpenings_Mobile

#Region "Section 1: BaseJobOpeningsRecordControl Class (Base Class for the JobOpeningsRecordControl Control)"


''' <summary>
''' The code-behind class is implemented by overriding the methods in the BaseJobOpeningsRecordControl base class.
''' </summary>
Public Class BaseJobOpeningsRecordControl
	Inherits BaseApplicationRecordControl

#Region "Section 1.1: Declarations of event handlers for the UI widgets:"

    ' Declarations of event handlers for the UI widgets


    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula
    Private _PreviousUIData As Hashtable = New Hashtable()
    
    
  
#End Region

  
#Region "Section 1.2: Page_Init and Page_Load event handlers of the Edit and Display controls are defined here."

    ' Page_Init event handler of the Edit Control
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub ' Control_Init

    ' Page_Load event handler of the Edit Control
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    
        ' Add postback event handlers.
        
        ' Add postback handlers for the child postback and urls for the buttons
        
        AddHandler Me.CancelButton.Click, AddressOf Me.CancelButton_Click
        AddHandler Me.DepartmentID.SelectedIndexChanged, AddressOf Me.DepartmentID_SelectedIndexChanged
        AddHandler Me.JobPosition.SelectedIndexChanged, AddressOf Me.JobPosition_SelectedIndexChanged
        AddHandler Me.Description.TextChanged, AddressOf Me.Description_TextChanged
        AddHandler Me.ExpirationDate.TextChanged, AddressOf Me.ExpirationDate_TextChanged
        AddHandler Me.OpenDate.TextChanged, AddressOf Me.OpenDate_TextChanged
    
    End Sub ' Control_Load


    ' Load data from database into UI controls.
    ' Will load all UI data for the query defined by the search criteria and sort order.
    Public Overridable Sub LoadData()
        ' Load data from the data source
        ' the following code loads a single record identified by the RecordUniqueId.
        ' Modify the code to load other types of data sources.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Once RecordUniqueId is set, usually by DataBind after the first load, the query
            ' string is no longer read. The panel visibility below is not touched on this path
            ' either.
            Me.DataSource = BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        ' Read where clause to retrieve the record and load the data
        Dim wc As WhereClause = CreateWhereClause()

        ' The panel is made visible before the query and hidden again on each "no record" path.
        ' SaveData reads this visibility to decide whether to save.
        Dim jobOpeningsRecordControlPanel As Panel = CType(FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)
        If jobOpeningsRecordControlPanel IsNot Nothing Then jobOpeningsRecordControlPanel.Visible = True


        ' With no usable where clause, an empty JobOpeningsRecord is bound but the panel stays
        ' hidden, so SaveData will not save it.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            ' Initialize an empty instance of the record and use it as the DataSource.
            Me.DataSource = New JobApplicationSystem.Business.JobOpeningsRecord()
            If jobOpeningsRecordControlPanel IsNot Nothing Then jobOpeningsRecordControlPanel.Visible = False
            Return
        Else
            ' At most two records are read and only the first is used. The record is then fetched
            ' again by its key with GetRecord rather than taken from the list.
            Dim recList() As JobApplicationSystem.Business.JobOpeningsRecord = BaseJobOpeningsTable.GetRecords(wc, Nothing, 0, 2)
            If recList.Length = 0 Then
                ' When the key matches no row, the panel is hidden and RunQuery is turned off.
                ' DataSource is not assigned in this branch.
                wc.RunQuery = False
                If jobOpeningsRecordControlPanel IsNot Nothing Then jobOpeningsRecordControlPanel.Visible = False
                Return
            End If
            Me.DataSource = BaseJobOpeningsTable.GetRecord(recList(0).GetID.ToXmlString(), True)
        End If

    
    End Sub

#End Region

  
#Region "Section 1.3: Set Methods for Record and Actions Panels"

    Public Overrides Sub DataBind()
        ' The PageSSLMode property implemented by the base Page class
        ' calls this method during every round trip to the server.
        ' It is useful for setting things up for the 1st time the page loads
        ' and needs to be done on each round trip, whether it is a post-back
        ' or not
        MyBase.DataBind()

        ' If the DataBind call comes when structures have been set up in 
        ' the session state, those structures tend to be stale. Clear them
        ' out so the newest information is available. Otherwise, you could
        ' get an error.
        Me.ClearControlsFromSession()

        ' Without a DataSource the fields keep whatever they showed before, and IsNewRecord and
        ' RecordUniqueId are not updated.
        If Me.DataSource Is Nothing Then Return

        Me.SetDepartmentID()
        Me.SetDepartmentIDLabel()
        Me.SetDescription()
        Me.SetDescriptionLabel()
        Me.SetExpirationDate()
        Me.SetExpirationDateLabel()
        Me.SetJobPosition()
        Me.SetJobPositionLabel()
        Me.SetOpenDate()
        Me.SetOpenDateLabel()
        Me.SetCancelButton()

        ' IsNewRecord starts as True and is cleared only for a record that already exists. Delete
        ' and the view state both depend on this flag.
        Me.IsNewRecord = True
        ' Following code only runs against a single record, 
        'so check if a record was found in the DataSource
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Not Me.DataSource.GetID Is Nothing Then
                ' Storing the key here makes later LoadData calls load by RecordUniqueId and skip
                ' the query string.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    
        Dim shouldResetControl As Boolean = False
        
    End Sub ' DataBind


    Public Overridable Sub SetDepartmentID()
        Dim selectedValue As String = Nothing
        ' There are three cases. A stored department is selected. An existing record with no
        ' department gets no selection. A new record gets the column default.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DepartmentIDSpecified Then
            selectedValue = Me.DataSource.DepartmentID.ToString()
        ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
            selectedValue = Nothing
        Else
            selectedValue = BaseJobOpeningsTable.DepartmentID.DefaultValue
        End If
        
        ' Populate the dropdown list 
        PopulateDepartmentIDDropDownList(selectedValue, 100)

    End Sub ' SetDepartmentID

        
  
    Public Overridable Sub SetDescription()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DescriptionSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseJobOpeningsTable.Description)
            Me.Description.Text = formattedValue
        Else
            Me.Description.Text = BaseJobOpeningsTable.Description.Format(BaseJobOpeningsTable.Description.DefaultValue)
        End If
        
        AddHandler Me.Description.TextChanged, AddressOf Me.Description_TextChanged
  
    End Sub ' SetDescription

        
  
    Public Overridable Sub SetExpirationDate()
        ' The current culture's short date pattern is passed to the client-side DateFormat script.
        ' Single quotes are removed because the pattern sits inside a single-quoted script string,
        ' and it is lower-cased. For example, "M/d/yyyy" becomes "m/d/yyyy".
        Me.ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ExpirationDateSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseJobOpeningsTable.ExpirationDate)
            Me.ExpirationDate.Text = formattedValue
        Else
            Me.ExpirationDate.Text = BaseJobOpeningsTable.ExpirationDate.Format(BaseJobOpeningsTable.ExpirationDate.DefaultValue)
        End If
        
        AddHandler Me.ExpirationDate.TextChanged, AddressOf Me.ExpirationDate_TextChanged
  
    End Sub ' SetExpirationDate

        
  
    Public Overridable Sub SetJobPosition()
        Dim selectedValue As String = Nothing
        ' This follows the same three cases as SetDepartmentID: the stored value, no selection for
        ' an existing record without one, or the column default for a new record.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobPositionSpecified Then
            selectedValue = Me.DataSource.JobPosition.ToString()
        ElseIf Me.DataSource IsNot Nothing AndAlso Me.DataSource.IsCreated Then
            selectedValue = Nothing
        Else
            selectedValue = BaseJobOpeningsTable.JobPosition.DefaultValue
        End If
        
        ' Populate the dropdown list 
        PopulateJobPositionDropDownList(selectedValue, 100)

    End Sub ' SetJobPosition

        
  
    Public Overridable Sub SetOpenDate()
        ' This uses the same culture-based date mask as ExpirationDate.
        Me.OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.OpenDateSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseJobOpeningsTable.OpenDate)
            Me.OpenDate.Text = formattedValue
        Else
            Me.OpenDate.Text = BaseJobOpeningsTable.OpenDate.Format(BaseJobOpeningsTable.OpenDate.DefaultValue)
        End If
        
        AddHandler Me.OpenDate.TextChanged, AddressOf Me.OpenDate_TextChanged
  
    End Sub ' SetOpenDate

        
    Public Overridable Sub SetDepartmentIDLabel()
    End Sub ' SetDepartmentIDLabel
        
    Public Overridable Sub SetDescriptionLabel()
    End Sub ' SetDescriptionLabel
        
    Public Overridable Sub SetExpirationDateLabel()
    End Sub ' SetExpirationDateLabel
        
    Public Overridable Sub SetJobPositionLabel()
    End Sub ' SetJobPositionLabel
        
    Public Overridable Sub SetOpenDateLabel()
    End Sub ' SetOpenDateLabel
        
    Public Overridable Sub ResetControl()
    End Sub
  
#End Region
  
#Region "Section 1.4: Handlers for UI Widget Events"

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' Variables already on a caller-supplied evaluator are cleared before the new ones are
        ' copied in.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each key As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(key.Key, key.Value)
            Next
        End If

        ' Without an explicit record the formula runs against this control's DataSource.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If

        e.CallingControl = Me

        Dim res As Object = e.Evaluate(formula)
        ' A null result is returned as an empty string, and the format is not applied to it.
        If res Is Nothing Then Return ""
        If Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula does not call Format( itself, so a value
            ' is never formatted twice.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(res, format)
            End If
        End If
        Return res.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

  
#End Region

  
#Region "Section 1.5: Save Methods and Method for Where Clause"

    Public Overridable Sub RegisterPostback()
    End Sub


    ' Saves the data to the database.
    Public Overridable Sub SaveData()
        ' The following code reloads the data from the data store and then
        ' saves it.  Modify the code to suit your need.  In particular, if there
        ' are any other controls that can modify this data, then you will probably not 
        ' want to call LoadData in this method.
        ' In that case, when you write code in the event handlers for those other controls, make sure you call LoadData.
        Me.LoadData()    

        Dim jobOpeningsRecordControlPanel As Panel = CType(FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)
        ' If the DisplayOnly property is set for this panel Section, don't save the data
        If Not IsNothing(jobOpeningsRecordControlPanel) AndAlso Not jobOpeningsRecordControlPanel.Visible Then
            Return
        End If

        ' If there are any Master/Detail child records, they should be saved in this method.
        ' Make sure to check whether a record is being inserted or updated, and use the existing DataSource property.
        If IsNothing(Me.DataSource) Then Return

        ' Validate data. Calls the Validate method.
        Me.Validate()

        
        ' Get the values of various fields from the UI
        Me.GetUIData()

        'The record is saved only if one of the column values is changed.
        If Me.DataSource.IsAnyValueChanged Then
            ' Updating a record in the database. 
            ' All, if any, of the form errors are resolved at this time. 
            ' Perhaps it was determined that the update should not proceed, in which case call SetError()
            ' with an error message. 
            ' To force a particular record action, such as "Delete", the last argument calls for a 
            ' postback and you can specify what action to take in HandlePostBackAction().
            Me.DataSource.Save()
        End If

        ' Set DataChanged to True so that the page is refreshed with the updated data.
        Me.DataChanged = True
        ' DataChanged and ResetData make Control_PreRender reload and rebind the record from the
        ' database.
        Me.ResetData = True
    
    End Sub ' SaveData

    ' Get the values of various input controls that this control contains
    ' The values are saved in the DataSource, which is of type BaseApplicationRecord
    ' Overriding this method gives you the option to over-ride or make any changes before the save happens.
    Public Overridable Sub GetUIData()
        
        Me.GetDepartmentID()
        Me.GetDescription()
        Me.GetExpirationDate()
        Me.GetJobPosition()
        Me.GetOpenDate()

    End Sub ' GetUIData

    Public Overridable Sub GetDepartmentID()
        ' Retrieve the value of UI control and set it on the data object.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.DepartmentID), _
            JobOpeningsTable.DepartmentID)

    End Sub ' GetDepartmentID
    
    
    
    Public Overridable Sub GetDescription()
        ' Retrieve the value of UI control and set it on the data object.
        Me.DataSource.Parse(Me.Description.Text, _
            JobOpeningsTable.Description)

    End Sub ' GetDescription
    
    
    
    Public Overridable Sub GetExpirationDate()
        ' Retrieve the value of UI control and set it on the data object.
        Me.DataSource.Parse(Me.ExpirationDate.Text, _
            JobOpeningsTable.ExpirationDate)

    End Sub ' GetExpirationDate
    
    
    
    Public Overridable Sub GetJobPosition()
        ' Retrieve the value of UI control and set it on the data object.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.JobPosition), _
            JobOpeningsTable.JobPosition)

    End Sub ' GetJobPosition
    
    
    
    Public Overridable Sub GetOpenDate()
        ' Retrieve the value of UI control and set it on the data object.
        Me.DataSource.Parse(Me.OpenDate.Text, _
            JobOpeningsTable.OpenDate)

    End Sub ' GetOpenDate
    
    
  

    ' Create a where clause for the primary key of this record provider.
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Here we are using querystring parameters to retrieve the primary key 
        ' of the record to be loaded.
        ' Modify the code if you are using other means of obtaining the record key
        Dim useSessionForWhereClause As Boolean = False
        ' Reset any existing inner filters.
        JobOpeningsTable.Instance.InnerFilter = Nothing
        
        
        Dim wc As WhereClause = New WhereClause()
        
            ' Below is the sample code showing how to create a where clause on the url identifying the record uniquely.
            ' Modify this to your liking.
            Dim jobOpeningsKeyString As String
            
            ' Get the value of the primary key of this record provider from the query string
            jobOpeningsKeyString = Page.Decrypt(Page.Request.QueryString("JobOpenings"))
            
            ' A missing or blank JobOpenings parameter stops the page with an error naming that
            ' parameter.
            If jobOpeningsKeyString Is Nothing OrElse jobOpeningsKeyString.Trim = "" Then
                ' Throw an exception and exit if a valid key is not specified.
                Throw New System.Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "JobOpenings"))
            End If
            
            ' Only the latest key is kept under this fixed session name, so two of these pages
            ' open in one session share it.
            HttpContext.Current.Session("QueryString in Edit-JobOpenings-Mobile") = jobOpeningsKeyString
            
            ' The key may come either as an XML key or as a plain ID value. Both forms filter on
            ' ID0 only.
            If BaseClasses.Data.KeyValue.IsXmlKey(jobOpeningsKeyString) Then
                
                ' Build the where clause using the passed primary key
                
                ' The wc.iAND() calls a method in the concrete subclass
                ' Modify the parameters if you are using more than one column in the key.
                Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(jobOpeningsKeyString)
                
                wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValueString(JobOpeningsTable.ID0))
                
            Else
                ' Build the where clause using the passed primary key
                
                ' The wc.iAND() calls a method in the concrete subclass
                ' Modify the parameters if you are using more than one column in the key.
                
                wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, jobOpeningsKeyString)
                
            End If
            
        Return wc

    End Function

    ' Creates search condition based on the text provided by the user
    Public Overridable Function CreateWhereClause( _
            ByVal searchText As String, _
            ByVal fromSearchControl As String, _
            ByVal AutoTypeAheadSearch As String, _
            ByVal AutoTypeAheadWordSeparators As String) As WhereClause

        ' Clear the master table cached inner filter.
        JobOpeningsTable.Instance.InnerFilter = Nothing
        
        ' No filter is ever added here, so the returned where clause is always empty.
        Dim searchWhereClause As WhereClause = New WhereClause()
        
		Dim bIsHttpContextCurrentNull As Boolean = False
		Dim AppRelativeVirtualPath As String
		
		AppRelativeVirtualPath = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
		
        Return searchWhereClause
    End Function

  
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
            ByVal resultItem As String, ByVal columnLength As Integer, _
            ByVal AutoTypeAheadDisplayFoundText As String, _
            ByVal autoTypeAheadSearch As String, _
            ByVal AutoTypeAheadWordSeparators As String, _
            ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, _
            autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, _
            ByVal resultItem As String, ByVal columnLength As Integer, _
            ByVal AutoTypeAheadDisplayFoundText As String, _
            ByVal autoTypeAheadSearch As String, _
            ByVal AutoTypeAheadWordSeparators As String, _
            ByVal resultList As ArrayList, _
            ByVal stripHTML As Boolean) As Boolean
            
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        
        ' This is -1 when the prefix does not occur at all, and 0 when the item starts with it.
        ' The comparison upper-cases both strings in the current thread culture.
        Dim startOfPrefixText As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
        Dim resultText As String = ""
        Dim found As Boolean = False
        
        Dim foundMatchedString As Boolean = False
        
        Dim i, j, n As Integer
        Dim regex As Regex

        ' Extract search results of the required size.
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And startOfPrefixText <> 0) Then
            regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regex.IsMatch(resultItem) Then
                startOfPrefixText = regex.Match(resultItem).Index
                foundMatchedString = True
            End If
            
            If startOfPrefixText >= 0 AndAlso resultItem(startOfPrefixText).ToString <> " " Then
                regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regex.IsMatch(resultItem) Then
                    startOfPrefixText = regex.Match(resultItem).Index
                    foundMatchedString = True
                End If
            End If
        End If
        
        ' Text is built only when the prefix starts the item, a word-start match was found above,
        ' or the mode is "anywhereinstring". In every other case the method returns False and adds
        ' nothing.
        If startOfPrefixText = 0 Or foundMatchedString Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex.IsMatch(resultItem) Then
                    startOfPrefixText = regex.Match(resultItem).Index
                    foundMatchedString = True
                End If
                ' In "atbeginningofmatchedstring" mode the text starts at the match. It is cut to
                ' about columnLength characters on whole-word boundaries only when the rest of the
                ' item is longer than that.
                If (Len(resultItem) - startOfPrefixText) <= columnLength Then
                    If startOfPrefixText = 0 Then
                        resultText = resultItem
                    Else
                        resultText = resultItem.Substring(startOfPrefixText)
                    End If
                Else
                    resultText = StringUtils.GetSubstringWithWholeWords(resultItem, startOfPrefixText, _
                        startOfPrefixText + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds halves to the nearest even number. A columnLength of 25 gives n =
                ' 12, and a columnLength of 15 gives n = 8.
                n = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    resultText = resultItem
                ElseIf (startOfPrefixText + Len(prefixText)) >= Len(resultItem) - 1 OrElse Len(resultItem) - startOfPrefixText < n Then
                    resultText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf startOfPrefixText <= n Then
                    resultText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    ' Otherwise the window starts n characters before the match, so the match
                    ' appears near the middle of the columnLength-wide text.
                    resultText = StringUtils.GetSubstringWithWholeWords(resultItem, startOfPrefixText - n, startOfPrefixText - n + columnLength, StringUtils.Direction.Both)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                ' In "atendofmatchedstring" mode the cut point moves to the first whitespace after
                ' the end of the match, or to the end of the item. The shown text is then the
                ' columnLength characters that end there.
                regex = New Regex("\s", RegexOptions.IgnoreCase)
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startOfPrefixText, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startOfPrefixText + 1) Else endOfMatch = startOfPrefixText + 1
                If regex.IsMatch(resultItem, endOfMatch) Then
                    startOfPrefixText = regex.Match(resultItem, endOfMatch).Index
                Else
                    startOfPrefixText = resultItem.Length
                End If
                If startOfPrefixText > Len(resultItem) Then
                    startOfPrefixText = Len(resultItem)
                End If
                If startOfPrefixText <= columnLength Then
                    resultText = resultItem.Substring(0, startOfPrefixText)
                Else
                    resultText = StringUtils.GetSubstringWithWholeWords(resultItem, startOfPrefixText - columnLength, startOfPrefixText, StringUtils.Direction.Backward)
                End If
            End If
            ' The trimmed text must still contain the prefix, compared case-insensitively in the
            ' current culture. Otherwise nothing is added and False is returned.
            n = resultText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If n < 0 Then
                Return found
            End If
            ' The suggestion is cut down to the single line that holds the match. It is cut at the
            ' first line break at or after the match, then everything up to and including the last
            ' line break before the match is dropped. For example, "abc" CRLF "foo bar" CRLF "xyz"
            ' with prefix "foo" yields "foo bar".
            Dim termRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)

            i = -1
            If termRegex.IsMatch(resultText, n) Then i = termRegex.Match(resultText, n).Index
            If i > -1 Then
                resultText = resultText.Substring(0, i)
            End If

            Dim revTermRegex As New Regex("(" & vbCrLf & "|" & vbLf & ")", _
                 RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

            j = -1
            If revTermRegex.IsMatch(resultText, n) Then j = revTermRegex.Match(resultText, n).Index
            If j > -1 Then

                resultText = resultText.Substring(j + revTermRegex.Match(resultText, n).Length)

            End If
                
            ' Empty strings and strings already in resultList are never added, so found is True
            ' only when a new entry was appended.
            If Not String.IsNullOrEmpty(resultText) AndAlso Not resultList.Contains(resultText) Then
                resultList.Add(resultText)
                found = True
            End If
        End If
        
        Return found
        
    End Function


    ' Validate method is called by the SaveData method, before the record is saved to the database.
    ' Put any code that is needed to validate the data before it gets saved
    ' (for e.g. database/server side validations specific to your application)
    Public Overridable Sub Validate()
        'Add validation statements here. Call SetError() method to record errors.

    ' To stop further processing, return from this method.
    End Sub

    ' All the following code is added in the actual class
    
#End Region

  
#Region "Section 1.6: Delete Method"

    'The Delete method is called when a record is marked for deletion.
    ' It deletes the database record for the DataSource as well as any 
    ' child records that have a DeletePolicy of  CASCADE.
    Public Overridable Sub Delete()
        ' A record that was never saved has nothing to delete. Otherwise the key is rebuilt from
        ' the XML kept in RecordUniqueId.
        If Me.IsNewRecord Then
            Return
        End If
        Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
        JobOpeningsTable.DeleteRecord(pk)

    End Sub

#End Region

  
#Region "Section 1.7: Page_PreRender event handler"

    ' Summary:
    ' This event handler is the last one called before control state and 
    ' view state are saved. The Page_PreRender method is called for the
    ' base page class and then for each contained control class, from the
    ' outermost to the innermost. Any changes to the user interface of the
    ' control should be made in a PreRender method to ensure that those changes
    ' are saved in view state and detected on postbacks.
    Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.PreRender
        Try
            DbUtils.StartTransaction()
            Me.RegisterPostback()
    
            ' A reload is skipped when the page has an error, so the user's entered values stay on
            ' screen for correction. Any failure is shown as a script alert instead of being
            ' thrown. EndTransaction runs in every case.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
            End If
    
          
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub ' Control_PreRender
#End Region

  
#Region "Section 1.8: State Management"
        
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

    End Sub

        
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
    End Sub
          
  
    ' Load view state
    ' Read the state of the control.  Restore the state saved above.
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)

        ' IsNewRecord travels through view state as "True" or "False". A missing or blank value
        ' leaves the current flag unchanged.
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)

        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If

      
    End Sub
        

    ' Save view state
    Protected Overrides Function SaveViewState() As Object
        ' These values are written before the base view state is saved, so LoadViewState can
        ' restore them on the next postback.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        
        ViewState("CheckSum") = Me.CheckSum
        

        Return MyBase.SaveViewState()
    End Function

  
#End Region

  
#Region "Section 1.9: Control Initializations"
    

    Public Overridable Sub SetCancelButton()
    'This is called from within the DataBind method and is used to initialize various UI controls
    'with data from the underlying record or perform other databinding functions on the record in UI
    End Sub


    ' This method creates where clause for DepartmentIDDropDownList control.
    ' This is used to create search/filter condition based on the text entered by user.
    Public Overridable Function CreateWhereClause_DepartmentIDDropDownList() As WhereClause
        ' The where clause is built based on the table's primary key and is used to
        ' retrieve a unique row to load in to the DepartmentID drop down list in the JobOpeningsRecordControl control.
        Dim wc As New WhereClause() ' supply the search condition to retrieve the required data	

        
        
        Return wc
    End Function
        
    ' This method creates where clause for JobPositionDropDownList control.
    ' This is used to create search/filter condition based on the text entered by user.
    Public Overridable Function CreateWhereClause_JobPositionDropDownList() As WhereClause
        ' The where clause is built based on the table's primary key and is used to
        ' retrieve a unique row to load in to the JobPosition drop down list in the JobOpeningsRecordControl control.
        Dim wc As New WhereClause() ' supply the search condition to retrieve the required data	

        
        
        Return wc
    End Function
        
    ' Fill the DepartmentID list.
    Protected Overridable Sub PopulateDepartmentIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        
        DepartmentID.Items.Clear()
        ' Index 0 always holds the "please select" entry with the fixed value "--PLEASE_SELECT--".
        ' Clearing the list first keeps repeated DataBind calls from piling up items.
        DepartmentID.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        
        ' Setup the WHERE clause and ORDER BY clause.
        Dim wc As WhereClause = CreateWhereClause_DepartmentIDDropDownList()
        
        Dim orderBy As OrderBy = New OrderBy(False, False)
        
        orderBy.Add(DepartmentsTable.Name, OrderByItem.OrderDir.Asc)
        
        Dim values As New Dictionary(Of String, Object)
        
        ' Load the data from the database.
        Dim itemValues() As JobApplicationSystem.Business.DepartmentsRecord = Nothing
        Dim evaluator As New FormulaEvaluator(Nothing)
        
        If wc.RunQuery Then
            
            ' Call GetRecords in batches of maxItems, until we have got all the 
            ' records, or we have got maxItems.
            Dim numberOfItems As Integer = 0
            Dim batchIndex As Integer = 0
            Dim addedItems As New ArrayList
            Do
                ' Loop through the data page by page.
                ' Get one batch of records
                itemValues = BaseDepartmentsTable.GetRecords(wc, orderBy, batchIndex, maxItems)
                ' Now populate the items in the list control
                Dim itemValue As JobApplicationSystem.Business.DepartmentsRecord
                For Each itemValue In itemValues
                    
                    Dim itemValueString As String = Nothing
                    Dim itemDisplayString As String = Nothing
                    If itemValue.ID0Specified Then
                        itemValueString = itemValue.ID0.ToString()
                        
                        ' Skip if maxItems # of items has been added
                        If numberOfItems < maxItems AndAlso DepartmentID.Items.FindByValue(itemValueString) Is Nothing Then
                            
                            ' The display text comes from the foreign key display setting when it
                            ' applies, then from the department Name, then from the ID itself.
                            ' Trimming afterwards assumes it is never Nothing.
                            Dim foundDFKA As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)
                            If foundDFKA AndAlso  BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                                itemDisplayString = BaseJobOpeningsTable.GetDFKA(itemValue, BaseJobOpeningsTable.DepartmentID)
                            End If
                            If Not foundDFKA Or String.IsNullOrEmpty(itemDisplayString) Then
                                itemDisplayString = itemValue.Format(DepartmentsTable.Name)
                            End If
                            
                            If itemDisplayString Is Nothing OrElse itemDisplayString.Trim = "" Then
                                itemDisplayString = itemValueString
                            End If
                            
                            If IsNothing(itemDisplayString) Then
                                itemDisplayString = ""
                            End If
                            
                            itemDisplayString = itemDisplayString.Trim
                            
                            'truncates the display string to 50 characters
                            If itemDisplayString.Length > 50 Then
                                itemDisplayString = itemDisplayString.Substring(0, 50) & "..."
                            End If
                                        
                            
                            
                            ' When a second record has the same display text, both entries get the
                            ' ID appended, with the ID cut to 38 characters. Two departments named
                            ' "Sales" with IDs 3 and 7 become "Sales (ID 3)" and "Sales (ID 7)".
                            ' Because addedItems remembers the plain text, a third "Sales" also
                            ' gets its ID appended.
                            Dim li As ListItem = DepartmentID.Items.FindByText(itemDisplayString)
                            If Not IsNothing(li) Then
                                addedItems.Add(itemDisplayString)
                                
                                If Not String.IsNullOrEmpty(li.Value) Then
                                    li.Text = itemDisplayString & " (ID " & li.Value.Substring(0, Math.Min(li.Value.Length, 38)) & ")"
                                End If
                                
                            End If
                                        
                        
                            Dim newItem As ListItem = New ListItem(itemDisplayString, itemValueString)
                            
                            DepartmentID.Items.Add(newItem)
                            
                            If addedItems.Contains(itemDisplayString) AndAlso Not String.IsNullOrEmpty(itemValueString) Then
                                newItem.Text = itemDisplayString & " (ID " & itemValueString.Substring(0, Math.Min(itemValueString.Length, 38)) & ")"
                            End If
                                        
                            
                            numberOfItems += 1
                        End If
                    
                    End If
                Next
                batchIndex += 1
            Loop While (itemValues.Length = maxItems AndAlso numberOfItems < maxItems)

        End If
        
        ' Retaining the selected value after postback.
        
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso _
            Not Utils.MiscUtils.SetSelectedValue(DepartmentID, selectedValue) AndAlso _
            Not Utils.MiscUtils.SetSelectedDisplayText(DepartmentID, selectedValue) Then
            
            Dim compoundFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            
            ' Construct the proper filter to select the record pointed to by the selectedvalue.
            Dim selectedWc As WhereClause = New WhereClause()
            
            compoundFilter.AddFilter(New BaseClasses.Data.ColumnValueFilter(DepartmentsTable.ID0, selectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
            
            selectedWc.AddFilter(compoundFilter, CompoundFilter.CompoundingOperators.And_Operator)
            
            'The reason we resort to a try/catch here is because the generated DataType has to serve the maximum possible range of values
            'for a given type per RDBMS. The table may contain values well out of the range of the actual table column (i.e. smallint vs int).
            Try
                Dim selectedItemValues() As JobApplicationSystem.Business.DepartmentsRecord = BaseDepartmentsTable.GetRecords(selectedWc, New OrderBy(False, False), 0, 1)
                Dim selectedVariables As New Dictionary(Of String, Object)
                
                If (Not (selectedItemValues Is Nothing) AndAlso selectedItemValues.Length = 1) Then
                    Dim itemValue As JobApplicationSystem.Business.DepartmentsRecord = selectedItemValues(0)
                    
                    Dim selectedDepartmentIDItemValueString As String = Nothing
                    Dim selectedDepartmentIDItemDisplayString As String = Nothing
                    
                    If itemValue.ID0Specified Then
                        selectedDepartmentIDItemValueString = itemValue.ID0.ToString()
                        
                        Dim foundDFKA_selectedDepartmentIDItem As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)
                        If foundDFKA_selectedDepartmentIDItem AndAlso  BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                        selectedDepartmentIDItemDisplayString = BaseJobOpeningsTable.GetDFKA(itemValue, BaseJobOpeningsTable.DepartmentID)
                        End If
                        
                        If Not foundDFKA_selectedDepartmentIDItem Or String.IsNullOrEmpty(selectedDepartmentIDItemDisplayString) Then
                            selectedDepartmentIDItemDisplayString = itemValue.Format(DepartmentsTable.Name)
                        End If
                            
                        If selectedDepartmentIDItemDisplayString Is Nothing OrElse selectedDepartmentIDItemDisplayString.Trim = "" Then
                            selectedDepartmentIDItemDisplayString = selectedDepartmentIDItemValueString
                        End If
                            
                        
                        
                        MiscUtils.ResetSelectedItem(DepartmentID, New ListItem(selectedDepartmentIDItemDisplayString, selectedDepartmentIDItemValueString))
                    End If
                End If
            Catch
                'convertsion error. Nothing needs to be done. 
            End Try
        End If
        
    End Sub


    ' Fill the JobPosition list.
    Protected Overridable Sub PopulateJobPositionDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)
        
        ' This builds the list the same way as PopulateDepartmentIDDropDownList, using positions
        ' ordered by Title0. It keeps the same 100-item cap, the same 50-character cut and the
        ' same ID suffix for duplicate titles.
        JobPosition.Items.Clear()
        JobPosition.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        
        ' Setup the WHERE clause and ORDER BY clause.
        Dim wc As WhereClause = CreateWhereClause_JobPositionDropDownList()
        
        Dim orderBy As OrderBy = New OrderBy(False, False)
        
        orderBy.Add(PositionsTable.Title0, OrderByItem.OrderDir.Asc)
        
        Dim values As New Dictionary(Of String, Object)
        
        ' Load the data from the database.
        Dim itemValues() As JobApplicationSystem.Business.PositionsRecord = Nothing
        Dim evaluator As New FormulaEvaluator(Nothing)
        
        If wc.RunQuery Then
            
            ' Call GetRecords in batches of maxItems, until we have got all the 
            ' records, or we have got maxItems.
            Dim numberOfItems As Integer = 0
            Dim batchIndex As Integer = 0
            Dim addedItems As New ArrayList
            Do
                ' Loop through the data page by page.
                ' Get one batch of records
                itemValues = BasePositionsTable.GetRecords(wc, orderBy, batchIndex, maxItems)
                ' Now populate the items in the list control
                Dim itemValue As JobApplicationSystem.Business.PositionsRecord
                For Each itemValue In itemValues
                    
                    Dim itemValueString As String = Nothing
                    Dim itemDisplayString As String = Nothing
                    If itemValue.ID0Specified Then
                        itemValueString = itemValue.ID0.ToString()
                        
                        ' Skip if maxItems # of items has been added
                        If numberOfItems < maxItems AndAlso JobPosition.Items.FindByValue(itemValueString) Is Nothing Then
                            
                            Dim foundDFKA As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)
                            If foundDFKA AndAlso  BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                                itemDisplayString = BaseJobOpeningsTable.GetDFKA(itemValue, BaseJobOpeningsTable.JobPosition)
                            End If
                            If Not foundDFKA Or String.IsNullOrEmpty(itemDisplayString) Then
                                itemDisplayString = itemValue.Format(PositionsTable.Title0)
                            End If
                            
                            If itemDisplayString Is Nothing OrElse itemDisplayString.Trim = "" Then
                                itemDisplayString = itemValueString
                            End If
                            
                            If IsNothing(itemDisplayString) Then
                                itemDisplayString = ""
                            End If
                            
                            itemDisplayString = itemDisplayString.Trim
                            
                            'truncates the display string to 50 characters
                            If itemDisplayString.Length > 50 Then
                                itemDisplayString = itemDisplayString.Substring(0, 50) & "..."
                            End If
                                        
                            
                            
                            Dim li As ListItem = JobPosition.Items.FindByText(itemDisplayString)
                            If Not IsNothing(li) Then
                                addedItems.Add(itemDisplayString)
                                
                                If Not String.IsNullOrEmpty(li.Value) Then
                                    li.Text = itemDisplayString & " (ID " & li.Value.Substring(0, Math.Min(li.Value.Length, 38)) & ")"
                                End If
                                
                            End If
                                        
                        
                            Dim newItem As ListItem = New ListItem(itemDisplayString, itemValueString)
                            
                            JobPosition.Items.Add(newItem)
                            
                            If addedItems.Contains(itemDisplayString) AndAlso Not String.IsNullOrEmpty(itemValueString) Then
                                newItem.Text = itemDisplayString & " (ID " & itemValueString.Substring(0, Math.Min(itemValueString.Length, 38)) & ")"
                            End If
                                        
                            
                            numberOfItems += 1
                        End If
                    
                    End If
                Next
                batchIndex += 1
            Loop While (itemValues.Length = maxItems AndAlso numberOfItems < maxItems)

        End If
        
        ' Retaining the selected value after postback.
        
        If selectedValue IsNot Nothing AndAlso selectedValue.Trim <> "" AndAlso _
            Not Utils.MiscUtils.SetSelectedValue(JobPosition, selectedValue) AndAlso _
            Not Utils.MiscUtils.SetSelectedDisplayText(JobPosition, selectedValue) Then
            
            Dim compoundFilter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            
            ' Construct the proper filter to select the record pointed to by the selectedvalue.
            Dim selectedWc As WhereClause = New WhereClause()
            
            compoundFilter.AddFilter(New BaseClasses.Data.ColumnValueFilter(PositionsTable.ID0, selectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
            
            selectedWc.AddFilter(compoundFilter, CompoundFilter.CompoundingOperators.And_Operator)
            
            'The reason we resort to a try/catch here is because the generated DataType has to serve the maximum possible range of values
            'for a given type per RDBMS. The table may contain values well out of the range of the actual table column (i.e. smallint vs int).
            Try
                Dim selectedItemValues() As JobApplicationSystem.Business.PositionsRecord = BasePositionsTable.GetRecords(selectedWc, New OrderBy(False, False), 0, 1)
                Dim selectedVariables As New Dictionary(Of String, Object)
                
                If (Not (selectedItemValues Is Nothing) AndAlso selectedItemValues.Length = 1) Then
                    Dim itemValue As JobApplicationSystem.Business.PositionsRecord = selectedItemValues(0)
                    
                    Dim selectedJobPositionItemValueString As String = Nothing
                    Dim selectedJobPositionItemDisplayString As String = Nothing
                    
                    If itemValue.ID0Specified Then
                        selectedJobPositionItemValueString = itemValue.ID0.ToString()
                        
                        Dim foundDFKA_selectedJobPositionItem As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)
                        If foundDFKA_selectedJobPositionItem AndAlso  BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                        selectedJobPositionItemDisplayString = BaseJobOpeningsTable.GetDFKA(itemValue, BaseJobOpeningsTable.JobPosition)
                        End If
                        
                        If Not foundDFKA_selectedJobPositionItem Or String.IsNullOrEmpty(selectedJobPositionItemDisplayString) Then
                            selectedJobPositionItemDisplayString = itemValue.Format(PositionsTable.Title0)
                        End If
                            
                        If selectedJobPositionItemDisplayString Is Nothing OrElse selectedJobPositionItemDisplayString.Trim = "" Then
                            selectedJobPositionItemDisplayString = selectedJobPositionItemValueString
                        End If
                            
                        
                        
                        MiscUtils.ResetSelectedItem(JobPosition, New ListItem(selectedJobPositionItemDisplayString, selectedJobPositionItemValueString))
                    End If
                End If
            Catch
                'convertsion error. Nothing needs to be done. 
            End Try
        End If
        
    End Sub


    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Dim handleDefault As Boolean = True
        
        Dim href As String = ""

        Try
        
            ' When the request has a non-empty "target" value, the page is taken to be a popup and
            ' is closed by script. Otherwise the user is sent back to the previous page.
            If Not (Me.Page.Request("target") = "") Then
                handleDefault = False
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
            End If
        
        Catch ex As Exception
            ' On error the redirect is skipped, the page is marked as having an error and the
            ' message is shown as an alert.
            handleDefault = False
            ' cancel exception processing when we try to redirect to the original opopup referrer
            Me.Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
        End Try
        If handleDefault Then
            ' Control values are kept in session before redirecting back.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()
        End If
    End Sub

  
#End Region

  
#Region "Section 1.10: Functions to handle events specified on UI widgets"

    Protected Overridable Sub DepartmentID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Values left in session under this list's ClientID are added as a new item and selected.
        ' They are removed afterwards so they apply only once. VB treats Nothing as equal to "",
        ' so both values must be present and non-empty.
        Dim selectedValue As String = CType(Page.Session(Me.DepartmentID.ClientID & "_SelectedValue"), String)
        Dim selectedText As String = CType(Page.Session(Me.DepartmentID.ClientID & "_SelectedDisplayText"), String)
        If selectedText <> "" AndAlso selectedValue <> "" Then
        Me.DepartmentID.Items.Add(new ListItem(selectedText,selectedValue))
        Me.DepartmentID.SelectedIndex = Me.DepartmentID.Items.Count - 1
        Page.Session.Remove(Me.DepartmentID.ClientID & "_SelectedValue")
        Page.Session.Remove(Me.DepartmentID.ClientID & "_SelectedDisplayText")
        End If
    End Sub
        
    Protected Overridable Sub JobPosition_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)
        ' This uses the same session handoff as DepartmentID_SelectedIndexChanged, keyed by the
        ' JobPosition ClientID.
        Dim selectedValue As String = CType(Page.Session(Me.JobPosition.ClientID & "_SelectedValue"), String)
        Dim selectedText As String = CType(Page.Session(Me.JobPosition.ClientID & "_SelectedDisplayText"), String)
        If selectedText <> "" AndAlso selectedValue <> "" Then
        Me.JobPosition.Items.Add(new ListItem(selectedText,selectedValue))
        Me.JobPosition.SelectedIndex = Me.JobPosition.Items.Count - 1
        Page.Session.Remove(Me.JobPosition.ClientID & "_SelectedValue")
        Page.Session.Remove(Me.JobPosition.ClientID & "_SelectedDisplayText")
        End If
    End Sub
        
    Protected Overridable Sub Description_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    End Sub
        
    Protected Overridable Sub ExpirationDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    End Sub
        
    Protected Overridable Sub OpenDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
    
    End Sub
        

#End Region
  
#Region "Section 1.11: Properties to access the UI widgets"

    
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ' Web controls
    
    
    '
    ' Summary:
    ' Read/Write RecordUniqueId as a string
    ' This is ideal jumping off point about how the data is retrieved
    ' from ViewState and query string as well.
    Public Property RecordUniqueId() As String
        Get
            ' The record key lives in view state, so it survives postbacks of this page but not a
            ' new request.
            Return CType(Me.ViewState("BaseJobOpeningsRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseJobOpeningsRecordControl_Rec") = value
        End Set
    End Property


' Declarations of property accessors for accessing the DataSource property of the generated Base Record Control
    ' This is the main data object that gets displayed in this record UI.
    ' See the Language Reference topic on "Record Sources" and the Base Classes
    ' for more information.
    Public Shadows Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
        Get
            ' The base field is cast on every access, so it must hold a JobOpeningsRecord or
            ' Nothing.
            Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
        End Get
        Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
            Me._DataSource = value
        End Set
    End Property


    ' Checksums are not implemented at the record control level.
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property

    Private _checkSum As String
  
    
    ' This property is used to implement paging on this record UI.  It is set
    ' while loading data using the value from this property on the Default.aspx
    ' page control to ensure that the page setting is remembered every time
    ' the page is refreshed.
    Public Property TotalPages() As Integer 
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer
    


    ' Sets the page index for the data displayed in this UI.
    Public Property PageIndex() As Integer 
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer
    
        

    ' Sets how many records should be displayed per page.
    Public Property PageSize() As Integer 
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Integer)
            _PageSize = value
        End Set
    End Property
    Private _PageSize As Integer
    

    ' Keeps track of the total number of records that can be displayed across
    ' pages.  This is used to decide whether to enable or disable the paging
    ' buttons.
    Public Property TotalRecords() As Integer 
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' TotalPages is recalculated only when PageSize is above zero, so PageSize must be set
            ' first. For example, 25 records at 10 per page gives 3 pages.
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property
    Private _TotalRecords As Integer
        
    ' Indicates if the Last Page link is clicked.
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage as Boolean
  


#Region "Helper Properties"
    
    public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            ' Each access searches the control tree again by ID.
            Return CType(FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    
    public ReadOnly Property DepartmentID() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(FindControlRecursively(Me, "DepartmentID"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property
    
    public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "DepartmentIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    public ReadOnly Property Description() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(FindControlRecursively(Me, "ExpirationDate"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    public ReadOnly Property ExpirationDateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "ExpirationDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    public ReadOnly Property JobPosition() As System.Web.UI.WebControls.DropDownList
        Get
            Return CType(FindControlRecursively(Me, "JobPosition"), System.Web.UI.WebControls.DropDownList)
        End Get
    End Property
    
    public ReadOnly Property JobPositionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "JobPositionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    public ReadOnly Property OpenDate() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(FindControlRecursively(Me, "OpenDate"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    public ReadOnly Property OpenDateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "OpenDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
#End Region
  
  
#End Region


    
  
#Region "Section 1.12: Redirect URL processing"
    
    Public Overrides Function ModifyRedirectUrl(url As String,ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String,ByVal arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim currentRecord As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
        Try
        currentRecord = Me.GetRecord()
        Catch ignore As Exception
        End Try
        ' Errors while getting the record are ignored. A URL with "{" placeholders still needs a
        ' record, so that case throws. A URL without placeholders is evaluated without one.
        If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
           Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, currentRecord, bEncrypt)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim currentRecord As JobApplicationSystem.Business.JobOpeningsRecord = Nothing
        Try
        currentRecord = Me.GetRecord()
        Catch ignore As Exception
        End Try
        If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
           Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, currentRecord, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, currentRecord, bEncrypt, False)
        End If
        
    End Function
    
     ''' <summary>
     ''' This returns the bound DataSource first, then a record loaded by RecordUniqueId, and throws
     ''' when neither is available.
     ''' </summary>
     Public Overridable Function GetRecord() As JobApplicationSystem.Business.JobOpeningsRecord
            If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
            End If
            If Me.RecordUniqueId IsNot Nothing Then
                Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
  
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region
    
End Class ' End of class

#End Region
    
End Namespace ' JobApplicationSystem.UI.Controls.Edit_JobOpenings_Mobile
