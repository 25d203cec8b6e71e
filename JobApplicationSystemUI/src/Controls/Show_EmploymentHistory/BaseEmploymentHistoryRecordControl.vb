' Shows one employment history record as read-only text and offers two links away from it. During
' PreRender, LoadData finds the record and DataBind fills the literals and the applicant link with
' HTML-encoded values. LoadData finds the record either through the unique id kept in view state
' or through the encrypted "EmploymentHistory" query-string parameter turned into a where clause.
' RecordUniqueId, IsNewRecord and CheckSum survive postbacks through view state, which lets
' Delete, GetRecord and the redirect handlers reach the same record later. The click handlers fill
' URL placeholders from that record inside a transaction and then redirect. EvaluateFormula and
' FormatSuggestions are helpers for formulas and type-ahead lists.
#Region "Imports statements"

Option Strict On
Imports System
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_EmploymentHistory

#Region "Section 1: Do not modify this section."

Public Class BaseEmploymentHistoryRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Holds a delegate bound to this control's EvaluateFormula, so code that accepts the
        ''' delegate can evaluate formulas through this control; AddressOf binds the overload whose
        ''' signature matches the delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

#Region "Section 2: Do not modify this section."

''' <summary>
''' Empty overridable hook wired to Init; subclasses add setup here.
''' </summary>
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

End Sub

''' <summary>
''' Handlers added with AddHandler are not kept between requests, so they are attached again on
''' every Load, which runs before ASP.NET raises postback click events.
''' </summary>
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Both controls must exist in the template: the properties return Nothing when
    ' FindControlRecursively finds no match, and AddHandler on Nothing would throw.
    AddHandler Me.DialogEditButton.Click, AddressOf DialogEditButton_Click
    AddHandler Me.ApplicantID.Click, AddressOf ApplicantID_Click

End Sub

    Private _PreviousUIData As New Hashtable()

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in view state under a fixed key so it survives postbacks; DataBind writes the record's
    ''' XML key here, and LoadData, Delete and GetRecord read it back.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseEmploymentHistoryRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Narrows the inherited _DataSource to EmploymentHistoryRecord; CType throws if the base field
    ''' holds a record of another type.
    ''' </summary>
    Public Overloads Property DataSource() As EmploymentHistoryRecord
        Get
            Return CType(Me._DataSource, EmploymentHistoryRecord)
        End Get
        Set(ByVal value As EmploymentHistoryRecord)
            Me._DataSource = value
        End Set
    End Property

    ' Retrieves the values from database and populates UI widgets
#Region "Data Functions"

        ''' <summary>
        ''' Sets DataSource by one of two paths and shows or hides the record panel; DataBind then
        ''' renders whatever this leaves in DataSource.
        ''' </summary>
        Public Overridable Sub LoadData()

            ' A non-blank stored id wins, so on postbacks after the first DataBind the record is
            ' fetched directly and the query string is not read again.
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then ' RECORD PASSED IN QUERYSTRING
                DataSource = BaseEmploymentHistoryTable.GetRecord(RecordUniqueId, True)
            Else ' RECORD NOT PASSED
                ' CreateWhereClause throws when the "EmploymentHistory" parameter is missing or
                ' blank, so that error rises out of LoadData to the caller's Catch.
                Dim wc As WhereClause = CreateWhereClause()
                ' If wc is Nothing, either the wc=false is specified in the querystring
                ' or a join query was run and the query returned no records

                ' Find the control panel
                Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)
                ' The panel is made visible first and hidden again only in the no-query or
                ' no-match cases, and SaveData later checks this visibility to decide whether to
                ' save.
                If panel IsNot Nothing Then panel.Visible = True

                ' With no query to run, a blank new record is bound so DataBind still has a
                ' non-null source, while the panel stays hidden.
                If wc Is Nothing OrElse Not wc.RunQuery Then
                    DataSource = New EmploymentHistoryRecord()
                    If panel IsNot Nothing Then panel.Visible = False

                    Return
                End If

            Dim recList() As EmploymentHistoryRecord = Nothing
            ' Only the first returned record is used; the list serves mainly to test whether any
            ' row matched.
            recList = BaseEmploymentHistoryTable.GetRecords(wc, Nothing, 0, 2)

            ' No match leaves DataSource as it was, marks the clause as not to run, and hides the
            ' panel.
            If recList.Length = 0 Then
                    wc.RunQuery = False
                    If panel IsNot Nothing Then panel.Visible = False
                    Return
                End If

                ' Re-reads the matched row by its XML key, which is the same lookup the stored-id
                ' branch uses, so both paths bind a record fetched in the same way.
                DataSource = BaseEmploymentHistoryTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            End If

        End Sub

        ''' <summary>
        ''' Order matters: the base binds first, session copies are cleared, a null DataSource stops
        ''' everything, and only then do the setters run and IsNewRecord and RecordUniqueId get
        ''' refreshed.
        ''' </summary>
        Public Overrides Sub DataBind()

            ' The DataBind method binds user interface controls with
            ' values from the DataSource (which could be a record
            ' or dataset) retrieved by the LoadData method.

            MyBase.DataBind()

            ' Session copies are cleared before the setters run, so the values shown come from
            ' DataSource.
            ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' You can add some extra logic or data-binding here.

            SetApplicantID()
            ' Each label setter is an empty hook here; the pairs run in a fixed order but none
            ' depends on another.
            SetApplicantIDLabel()
            SetDateLeft()
            SetDateLeftLabel()
            SetDateStarted()
            SetDateStartedLabel()
            SetEmployerLocation()
            SetEmployerLocationLabel()
            SetEmployerName()
            SetEmployerNameLabel()
            SetJobTitle()
            SetJobTitleLabel()


            ' Empty hook for subclasses to set up the edit button.
            SetDialogEditButton()

            ' Starts as new and is cleared only for a record that reports IsCreated; Delete skips
            ' records still marked new.
            IsNewRecord = True
            If Me.DataSource.IsCreated Then
                IsNewRecord = False
                If DataSource.GetID() IsNot Nothing Then
                    ' Storing the key here makes the next postback's LoadData take the direct
                    ' stored-id branch.
                    RecordUniqueId = DataSource.GetID().ToXmlString()
                End If
            End If

            Dim shouldResetControl As Boolean = False

        End Sub

        ''' <summary>
        ''' Shows the applicant key as link text. When the foreign key is expandable and set to
        ''' display-as, GetDFKA supplies display text, with Format as the fallback if it returns
        ''' Nothing; otherwise the raw ID is shown.
        ''' </summary>
        Public Overridable Sub SetApplicantID() 


            If DataSource IsNot Nothing AndAlso DataSource.ApplicantIDSpecified Then

                Dim formattedValue As String = "" 
                ' Looks up through the table definition whether ApplicantID is a single-column
                ' foreign key that can be expanded to display text.
                Dim isForeignKeyExpanded As Boolean = (CType(EmploymentHistoryTable.Instance.TableDefinition,BaseClasses.Data.BaseTableDefinition).IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)) 

                If isForeignKeyExpanded AndAlso BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then 

                    formattedValue = BaseEmploymentHistoryTable.GetDFKA(DataSource.ApplicantID.ToString(), BaseEmploymentHistoryTable.ApplicantID, Nothing) 
                    If formattedValue Is Nothing Then formattedValue = DataSource.Format(BaseEmploymentHistoryTable.ApplicantID)

                Else 

                    formattedValue = DataSource.ApplicantID.ToString() 

                End If 

                ' The link text is HTML-encoded before it is assigned.
                ApplicantID.Text = System.Web.HttpUtility.HtmlEncode(formattedValue) 

                ' The tooltip uses the unencoded value with "<wbr/>" removed, so
                ' "Smith<wbr/>Jones" gives the tooltip "Go to SmithJones".
                ApplicantID.ToolTip = "Go to " & formattedValue.Replace("<wbr/>", "")

            Else

                ' Applies when there is no record or ApplicantID is not set, and shows the
                ' column's formatted default value instead.
                ApplicantID.Text = BaseEmploymentHistoryTable.ApplicantID.Format(BaseEmploymentHistoryTable.ApplicantID.DefaultValue) 

            End If

        End Sub

        ''' <summary>
        ''' The same pattern serves SetDateStarted, SetEmployerLocation, SetEmployerName and
        ''' SetJobTitle: format the stored value and HTML-encode it, or else format the column
        ''' default, and replace any blank result with "&amp;nbsp;".
        ''' </summary>
        Public Overridable Sub SetDateLeft() 

            ' The Specified flag separates a value that is present from an unset one; only present
            ' values go through the record's Format.
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.DateLeftSpecified) Then

                Dim formattedValue As String = Me.DataSource.Format(BaseEmploymentHistoryTable.DateLeft)

                ' Literal renders Text as given, so stored text is HTML-encoded here. The "&nbsp;"
                ' below is assigned after encoding so it stays an entity and keeps an empty cell
                ' from collapsing.
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                DateLeft.Text = formattedValue

            Else

                DateLeft.Text = BaseEmploymentHistoryTable.DateLeft.Format(BaseEmploymentHistoryTable.DateLeft.DefaultValue) 

            End If

            ' Trim makes a result of only spaces count as blank as well, so "   " is replaced with
            ' "&nbsp;" too.
            If DateLeft.Text Is Nothing OrElse DateLeft.Text.Trim = "" Then
                    DateLeft.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the DateStarted column and literal.
        ''' </summary>
        Public Overridable Sub SetDateStarted() 

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.DateStartedSpecified) Then

                Dim formattedValue As String = Me.DataSource.Format(BaseEmploymentHistoryTable.DateStarted)

                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                DateStarted.Text = formattedValue

            Else

                DateStarted.Text = BaseEmploymentHistoryTable.DateStarted.Format(BaseEmploymentHistoryTable.DateStarted.DefaultValue) 

            End If

            If DateStarted.Text Is Nothing OrElse DateStarted.Text.Trim = "" Then
                    DateStarted.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the EmployerLocation column and literal.
        ''' </summary>
        Public Overridable Sub SetEmployerLocation() 

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.EmployerLocationSpecified) Then

                Dim formattedValue As String = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerLocation)

                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                EmployerLocation.Text = formattedValue

            Else

                EmployerLocation.Text = BaseEmploymentHistoryTable.EmployerLocation.Format(BaseEmploymentHistoryTable.EmployerLocation.DefaultValue) 

            End If

            If EmployerLocation.Text Is Nothing OrElse EmployerLocation.Text.Trim = "" Then
                    EmployerLocation.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the EmployerName column and literal.
        ''' </summary>
        Public Overridable Sub SetEmployerName() 

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.EmployerNameSpecified) Then

                Dim formattedValue As String = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerName)

                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                EmployerName.Text = formattedValue

            Else

                EmployerName.Text = BaseEmploymentHistoryTable.EmployerName.Format(BaseEmploymentHistoryTable.EmployerName.DefaultValue) 

            End If

            If EmployerName.Text Is Nothing OrElse EmployerName.Text.Trim = "" Then
                    EmployerName.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the JobTitle column and literal.
        ''' </summary>
        Public Overridable Sub SetJobTitle() 

            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.JobTitleSpecified) Then

                Dim formattedValue As String = Me.DataSource.Format(BaseEmploymentHistoryTable.JobTitle)

                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                JobTitle.Text = formattedValue

            Else

                JobTitle.Text = BaseEmploymentHistoryTable.JobTitle.Format(BaseEmploymentHistoryTable.JobTitle.DefaultValue) 

            End If

            If JobTitle.Text Is Nothing OrElse JobTitle.Text.Trim = "" Then
                    JobTitle.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Label setters are empty overridable hooks, so the label literals keep their markup text
        ''' unless a subclass sets them.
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
        ''' Empty overridable hook.
        ''' </summary>
        Public Overridable Sub ResetControl()
        
        End Sub

        ''' <summary>
        ''' Core evaluator that every other overload calls. It reuses the given FormulaEvaluator or
        ''' makes a new one, loads the variables, points it at a record and this control, and
        ''' evaluates. A Nothing result becomes "".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord _
                                                    , ByVal format As String, ByVal variables As IDictionary(Of String, Object) _
                                                    , ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Clearing first means a caller-supplied evaluator loses any variables set on it
            ' before this call; only the passed dictionary's entries remain.
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim iDict As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While (iDict.MoveNext())
                    e.Variables.Add(iDict.Current.Key, iDict.Current.Value)
                End While
            End If
            ' Falls back to this control's DataSource when no record is given, so formulas resolve
            ' against the bound employment history row.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) Then
                ' The outer format is skipped when the formula text contains "Format(", which
                ' keeps a value from being formatted twice. For example, "=Amount" with format "C"
                ' is formatted here, while "=Format(Amount,\"C\")" returns result.ToString(). The
                ' test is case-sensitive.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtils.Format(result, format)
                End If
            End If
            Return result.ToString()
        End Function


''' <summary>
''' The shorter overloads only supply defaults: includeDS True unless given, no evaluator unless
''' given, and no format or variables when they are omitted.
''' </summary>
Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
		End Function

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
		End Function

Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
		End Function

''' <summary>
''' The only short overload that passes a caller's evaluator through; it sends no format, so the
''' result is plain ToString().
''' </summary>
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


    ''' <summary>
    ''' Empty hook called at the start of PreRender, before any data loads.
    ''' </summary>
    Public Overridable Sub RegisterPostback()

    End Sub


    ' The following code block shows the SaveData method.
    ' This method is called by the SaveButton_Click or ProcessData methods in the Controller class
    ' in order to save the postback data.

    Public Overridable Sub SaveData()
        ' Reloads first so that UI values are applied to the record as stored. A hidden panel,
        ' meaning no matching record, ends the save.
        LoadData()

        'Find the control panel 
        Dim panel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryRecordControlPanel"), Panel)

        ' If the panel is not visible then do nothing
        If Not IsNothing(panel) AndAlso Not panel.Visible Then
            Return
        End If

        ' Nothing to save without a bound record.
        If IsNothing(DataSource) Then
            Return
        End If

        ' Validation runs before any UI value is copied, so a subclass that throws in Validate
        ' stops the save before the record is touched.
        Me.Validate()

        Me.GetUIData()

        ' Save runs only when some field was changed, so an unchanged record causes no database
        ' write.
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
        End If

        ' Both flags are set even when nothing was written, which makes PreRender reload and
        ' rebind even on a page refresh.
        Me.DataChanged = True
        Me.ResetData = True

    End Sub


    ' The following code block shows the GetUIData method.
    ' This method is called by the SaveData methods to retrieve values from the UI.
    ' This method in turn calls the GetXX methods for each of the user-interface fields/columns.   
    Public Overridable Sub GetUIData()

        ' Calls each field's getter in a fixed order; these are the points where UI values are
        ' copied into DataSource.
        Me.GetApplicantID()

        Me.GetDateLeft()

        Me.GetDateStarted()

        Me.GetEmployerLocation()

        Me.GetEmployerName()

        Me.GetJobTitle()

    End Sub

    ''' <summary>
    ''' Each getter is empty in this class, so GetUIData alone changes no field; an override writes
    ''' its control's value into DataSource.
    ''' </summary>
    Public Overridable Sub GetApplicantID()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

    Public Overridable Sub GetDateLeft()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

    Public Overridable Sub GetDateStarted()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

    Public Overridable Sub GetEmployerLocation()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

    Public Overridable Sub GetEmployerName()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

    Public Overridable Sub GetJobTitle()


        ' If the TextBox has no Value To Write back we do not do anything.
    End Sub

#End Region

#Region "Methods to create a WhereClause"

    ' The following code block shows the CreateWhereClause method.
    ' This method is used to retrieve the subset of records from the datastore that match the current search criteria.
    ' It is used by the LoadData method to populate this record control.
    Public Overridable Function CreateWhereClause() As WhereClause

        ' Builds a filter on the ID0 key from the encrypted "EmploymentHistory" query-string
        ' parameter, throwing when it is absent.
        Dim wc As WhereClause
        Dim isFirstTimeLoad As Boolean = False

        ' Clears InnerFilter on the table's shared Instance so no filter left from earlier use
        ' joins this query.
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        wc = New WhereClause()

    Dim recordIdClause As String
    ' The parameter is decrypted through the page before use, so a raw, unencrypted key value in
    ' the URL is not used as is.
    recordIdClause = Page.Decrypt(Me.Page.Request.QueryString("EmploymentHistory"))
    ' A missing or all-space value throws the localized UrlParamMissing message, with its {URL}
    ' token replaced by the parameter name.
    If recordIdClause Is Nothing OrElse recordIdClause.Trim = "" Then
        Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "EmploymentHistory"))
    End If
    ' Keeps the decrypted value in session under a fixed key for later use by other code.
    System.Web.HttpContext.Current.Session("QueryString in Show-EmploymentHistory") = recordIdClause

    ' An XML-form key is parsed and only its ID0 column value goes into the filter; any other text
    ' is compared with ID0 as is.
    If KeyValue.IsXmlKey(recordIdClause) Then
        Dim pkValue As KeyValue = KeyValue.XmlToKey(recordIdClause)
        wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseEmploymentHistoryTable.ID0))
    Else
        wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recordIdClause)
    End If

    Return wc
    End Function
    
    ''' <summary>
    ''' Returns a WhereClause with no conditions after the same InnerFilter reset; none of the
    ''' search arguments changes the result.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        EmploymentHistoryTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim isAutoTypeAheadSearch As Boolean = False

        Dim AppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)

        Return wc
    End Function

    ''' <summary>
    ''' Same as the main overload with stripHTML False.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    ''' <summary>
    ''' Finds prefixText in resultItem, cuts a snippet of about columnLength characters around it
    ''' according to the display mode, and trims that snippet to the line holding the match. The
    ''' snippet is added to resultList if it is new. Returns True only when an item was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        ' When set, both strings are turned into plain text before matching, so tags do not affect
        ' positions.
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' Case-insensitive position under the current culture: 0 means the item starts with the
        ' prefix and -1 means the prefix is absent.
        Dim targetPosition As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim breakPosition As Integer
        Dim result As String = ""
        Dim temp As String
        Dim patternFound As Boolean = False
        Dim itemAdded As Boolean = False

        'If the AutoTypeAheadSearch mode is set to wordsstartingwithsearchstring and search string isnt found at the beginning of resultitem
        'then look for each word in resultitem to check if it starts with the prefix text
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And (targetPosition <> 0) Then
            'The regex expression below looks for each word in resulItem to check if it starts with prefix Text
            Dim pattern As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

            ' AutoTypeAheadWordSeparators is used as raw regex text in front of the escaped
            ' prefix. For example, separators "[ ,]" with prefix "jo" in "Mary Jones" match at 4,
            ' the space, and that index becomes the target.
            If pattern.IsMatch(resultItem) Then
                targetPosition = pattern.Match(resultItem).Index
                patternFound = True
            End If

            ' If the character at the target is not a space, the match is moved back to the start
            ' of that run of non-space characters. For example, "Smith,Jones" gives target 5
            ' (','), then "\S*[ ,]jo" matches at 0.
            If targetPosition >= 0 AndAlso resultItem(targetPosition).ToString <> " " Then
                ' A -1 target skips this step. For "Majors" with prefix "jo" the target is 2,
                ' neither pattern matches, patternFound stays False, and the item is rejected
                ' below.
                Dim pattern1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                If pattern1.IsMatch(resultItem) Then
                    targetPosition = pattern1.Match(resultItem).Index
                    patternFound = True
                End If
            End If
        End If

        ' Goes on only for a match at the start, a word-start match found above, or
        ' anywhere-in-string mode; otherwise nothing is added and False is returned.
        If targetPosition = 0 Or patternFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' if the AutoTypeAheadDisplayFoundText is set to atbeginningofmatchedstring then get column length number of chars
            ' from matched resultitem string irrespective of where the searched string occurs
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode the target moves back to the start of the word holding the
                ' match. For example, "Mary Majors" with "jo" gives 5, and with columnLength 20
                ' the 6 remaining characters fit, so the result is "Majors".
                Dim pattern As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If pattern.IsMatch(resultItem) Then
                        targetPosition = pattern.Match(resultItem).Index
                        patternFound = True
                    End If
                End If

                'Get column length number of chars from searched string irrespective of where searched string occurs
                If Len(resultItem) - targetPosition <= columnLength Then
                    ' When the rest of the string fits in columnLength it is taken whole from the
                    ' target; otherwise GetSubstringWithWholeWords extends forward on whole words.
                    If targetPosition = 0 Then
                        result = resultItem
                    Else
                        result = resultItem.Substring(targetPosition)
                    End If
                Else
                    result = StringUtils.GetSubstringWithWholeWords(resultItem, targetPosition, targetPosition + columnLength, StringUtils.Direction.Forward)
                End If

                ' if the AutoTypeAheadDisplayFoundText is set to inmiddleofmatchedstring then get column length even number of chars
                ' before and after matched resultitem string irrespective of where the searched string occurs
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds halves to even, so columnLength 25 gives 12 and columnLength 15
                ' gives 8.
                Dim halfColumnLength As Integer = CInt(columnLength / 2)

                ' Four cases: the whole item fits, the match is near the end, near the start, or
                ' in the middle.
                If Len(resultItem) <= columnLength Then
                    result = resultItem
                ElseIf targetPosition + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - targetPosition < halfColumnLength Then ' if not nearly ending searched string in resultitem
                    ' For columnLength 20 and an item 60 characters long, a 3-character match at
                    ' 55 reaches index 59, so the window is 39..59, widened backward to whole
                    ' words.
                    result = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                ElseIf targetPosition <= halfColumnLength Then ' if not nearly starting searched string in resultitem
                    result = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                Else
                    ' A match at 30 with columnLength 20 (half 10) gives a window of 20..40,
                    ' widened both ways to whole words. A match at 5 falls in the near-start case
                    ' and takes 0..20.
                    result = StringUtils.GetSubstringWithWholeWords(resultItem, targetPosition - halfColumnLength, targetPosition - halfColumnLength + columnLength, StringUtils.Direction.Both)
                End If

                ' if the AutoTypeAheadDisplayFoundText is set to atendofmatchedstring then get column length number of chars
                ' before matched resultitem string irrespective of where the searched string occurs
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim pattern As Regex = New Regex("\s", RegexOptions.IgnoreCase)

                ' The end is moved to the first whitespace after the matched text, so the result
                ' ends on a whole word. With no later whitespace, it runs to the end of the
                ' string.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(targetPosition, 0), StringComparison.CurrentCultureIgnoreCase)
                ' The end is at least one past the target; if the prefix is not found from the
                ' target onward, only targetPosition + 1 is used. For "Senior Java Developer" with
                ' "jav" at 7, the end is max(10, 8) = 10, and the next whitespace at 11 becomes
                ' the target.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), targetPosition + 1) Else endOfMatch = targetPosition + 1
                If pattern.IsMatch(resultItem, endOfMatch) Then
                    targetPosition = pattern.Match(resultItem, endOfMatch).Index
                Else
                    targetPosition = resultItem.Length
                End If

                ' Keeps the end inside the string before it is used as a length.
                If targetPosition > Len(resultItem) Then
                    targetPosition = Len(resultItem)
                End If

                ' Continuing the example, an end of 11 with columnLength 20 gives "Senior Java";
                ' with columnLength 8 the text is taken from 3..11, moved back to whole words.
                If targetPosition <= columnLength Then
                    result = resultItem.Substring(0, targetPosition)
                Else
                    result = StringUtils.GetSubstringWithWholeWords(resultItem, targetPosition - columnLength, targetPosition, StringUtils.Direction.Backward)
                End If
            End If

            ' Both AutoTypeAheadSearch modes (wordsstartingwithsearchstring/anywhereinstring)
            ' may have newline char in the searched string 
            breakPosition = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

            ' If the cut snippet no longer contains the prefix, it is not useful as a suggestion
            ' and nothing is added.
            If breakPosition < 0 Then
                Return False
            End If

            ' Finds the first CRLF or LF at or after the match and cuts the snippet there. In
            ' "Line one\r\nJava dev\r\nmore" with "java" (at 10), the cut at 18 leaves "Line
            ' one\r\nJava dev".
            Dim pattern7 As Regex = New Regex("(" & ControlChars.Cr & ControlChars.Lf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
            Dim last As Integer = -1

            If pattern7.IsMatch(result, breakPosition) Then
                last = pattern7.Match(result, breakPosition).Index
            End If

            If last > -1 Then
                result = result.Substring(0, last)
            End If

            ' RightToLeft starting at the match finds the nearest line break before it. In the
            ' example, the "\r\n" at 8 (length 2) is found, so the snippet becomes "Java dev".
            Dim pattern8 As Regex = New Regex("(" & ControlChars.Cr & ControlChars.Lf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim second As Integer = -1

            If pattern8.IsMatch(result, breakPosition) Then
                second = pattern8.Match(result, breakPosition).Index
            End If

            If second > -1 Then
                ' The slice starts just past the whole break, so both characters of a CRLF are
                ' dropped.
                result = result.Substring(second + (pattern8.Match(result, breakPosition)).Length)
            End If

            ' Empty snippets are ignored; ArrayList.Contains compares with Equals, so only an
            ' exact duplicate string is skipped.
            If Not String.IsNullOrEmpty(result) Then
                If Not resultList.Contains(result) Then
                    resultList.Add(result)
                    itemAdded = True
                End If
            End If
        End If

        ' False covers every path where nothing new was added to resultList.
        Return itemAdded
    End Function

#End Region

#Region "Validate Method"

    ' The code in this method performs the client side validation for the field.
    ' This method is called from Control_Init of the associated table control.
    Public Overridable Sub Validate()

        ' For security, the client side validation is replicated on the server 
        ' so that in case there are any changes, the server side validation will
        ' also be executed.

    End Sub

#End Region

#Region "Delete Method"

    ''' <summary>
    ''' Deletes by the key kept in view state, so it works on postbacks without reloading the record
    ''' first.
    ''' </summary>
    Public Overridable Sub Delete()

        ' If this record is not yet available in the database 
        ' then return
        If Me.IsNewRecord Then
            Return
        End If

        ' Delete the record from the database.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        ' XmlToKey parses RecordUniqueId, which DataBind set from the record's own XML key.
        BaseEmploymentHistoryTable.DeleteRecord(pkValue)

    End Sub

#End Region

#Region "Control Event Handlers"

    ' The following code block contains the PreRender event for the container
    ' control which in turn to call the LoadData and DataBind methods.  Note
    ' the use of the DataChanged and ResetData flags.  ResetData is a flag that
    ' indicates whether or not the data for this control has been updated by
    ' an event handler.  Note that the PreRender method uses these
    ' flags, thus we are using an implicit rules for PreRender event handlers
    ' and Load event handlers executing after the event that changes the data.

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' Load and bind run inside one transaction that the Finally always ends, even on error.
        Try

            DbUtils.StartTransaction

            Me.RegisterPostback()

            ' After an error, or on a refresh with neither flag set, the controls keep what they
            ' already show. Otherwise the record is reloaded and rebound, for instance after
            ' SaveData sets DataChanged and ResetData.
            If Page.ErrorOnPage OrElse (Page.IsPageRefresh AndAlso Me.DataChanged = False AndAlso Me.ResetData = False) Then
                ' No need to do anything. Use the data already in the UI.
            Else          
                Me.LoadData()
                Me.DataBind()
            End If

        Catch ex As Exception
            ' Exceptions are not rethrown; the message is shown to the user as a script alert.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Only passes through to the base.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

    End Sub

    ''' <summary>
    ''' Restores the values SaveViewState stored; blank or missing entries leave the current values
    ''' as they are.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            ' Boolean.Parse accepts the "True" or "False" text written by ToString in
            ' SaveViewState.
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If

    End Sub

    ''' <summary>
    ''' Entries are written to ViewState before the base call so they are part of the state it
    ''' returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        ' Save the unique identfier for this particular record.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function

    Public Overridable Sub SetDialogEditButton() 

    End Sub

    ''' <summary>
    ''' Builds the edit page URL for this record and redirects to it, or shows an alert and stays on
    ''' the page if building the URL fails.
    ''' </summary>
    Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs) 
        ' {PK} is filled from the current record by the ModifyRedirectUrl calls below.
        Dim navigateUrl As String = "../EmploymentHistory/Edit-EmploymentHistory.aspx?EmploymentHistory={PK}" 
        ' Any RedirectStyle from the request is appended unchanged.
        If Me.Page.Request("RedirectStyle") <> "" Then 
            navigateUrl = navigateUrl & "&RedirectStyle=" & Me.Page.Request("RedirectStyle") 
        End If
        Dim shouldRedirect As Boolean = True
        Dim readOnlyString As String = "" 

        Try
            DbUtils.StartTransaction


            ' This control expands placeholders first, then the page handles any that are left,
            ' with encryption requested both times.
            navigateUrl = Me.ModifyRedirectUrl(navigateUrl, "", True) 
            navigateUrl = Me.Page.ModifyRedirectUrl(navigateUrl, "", True) 


        Catch ex As Exception
            ' On failure the transaction is rolled back, the page is flagged with an error so
            ' PreRender keeps the current UI, and no redirect happens.
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        ' Redirect runs after Finally has ended the transaction, and outside the Try, so the Catch
        ' never handles anything that Response.Redirect raises while ending the response.
        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(navigateUrl)
        End If

    End Sub


    ''' <summary>
    ''' Works like DialogEditButton_Click but goes to the applications page; the braced placeholder
    ''' names this control and a foreign key, and EvaluateExpressions resolves it from the current
    ''' record.
    ''' </summary>
    Public Overridable Sub ApplicantID_Click(ByVal sender As Object, ByVal args As System.EventArgs) 
        Dim navigateUrl As String = "../Applications/Show-Applications.aspx?Applications={EmploymentHistoryRecordControl:FK:ApplicationsEmploymentHistory}" 
        If Me.Page.Request("RedirectStyle") <> "" Then 
            navigateUrl = navigateUrl & "&RedirectStyle=" & Me.Page.Request("RedirectStyle") 
        End If
        Dim shouldRedirect As Boolean = True
        Dim readOnlyString As String = "" 

        Try
            DbUtils.StartTransaction


            navigateUrl = Me.ModifyRedirectUrl(navigateUrl, "", True) 
            navigateUrl = Me.Page.ModifyRedirectUrl(navigateUrl, "", True) 


        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            shouldRedirect = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try

        If shouldRedirect Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(navigateUrl)
        End If

    End Sub

    Private _checkSum As String
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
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
            ' TotalPages is recomputed only when PageSize is positive, so PageSize must be set
            ' first. For example, 45 records with PageSize 10 gives Ceiling(4.5) = 5.
            If Me.PageSize > 0 Then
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

    ' Returns the Master Page reference
    Public Shadows ReadOnly Property Page() as BaseApplicationPage
        Get
            ' CType throws if the hosting page is not a BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property


    ''' <summary>
    ''' Each access searches the control tree again and returns Nothing when no control with that ID
    ''' exists.
    ''' </summary>
    Public ReadOnly Property ApplicantID() As LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), LinkButton)
        End Get
    End Property
        
    ''' <summary>
    ''' The label literals below are found in the same way, each by its own ID.
    ''' </summary>
    Public ReadOnly Property ApplicantIDLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property DateLeft() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property DateLeftLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property DateStarted() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property DateStartedLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property DialogEditButton() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), ImageButton)
            End Get
        End Property
        
    Public ReadOnly Property EmployerLocation() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property EmployerLocationLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property EmployerName() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property EmployerNameLabel() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), Literal)
            End Get
        End Property
        
    Public ReadOnly Property JobTitle() As Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), Literal)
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

    ''' <summary>
    ''' Passes this control to the page's EvaluateExpressions so placeholders can resolve against
    ''' this record.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession) 
    End Function

    ''' <summary>
    ''' Errors from GetRecord are swallowed; a missing record is an error only if the URL has a "{"
    ''' placeholder. For example, "../x.aspx?a=1" passes through with rec Nothing.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = GetRecord()
        Catch ex As Exception
        End Try
        ' Throws the localized RecDataSrcNotInitialized message when placeholders exist but no
        ' record could be found.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ''' <summary>
    ''' Same record lookup as above. includeSession False selects the overload that takes an extra
    ''' False, and True uses the shorter one.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As EmploymentHistoryRecord = Nothing
        Try
            rec = GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End Function

    ''' <summary>
    ''' Prefers the bound DataSource, then fetches by the stored id, and throws the localized
    ''' RetrieveRec message when neither is available.
    ''' </summary>
    Public Overridable Function GetRecord() As EmploymentHistoryRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        ' Only Nothing is tested here, so a blank id still leads to a fetch.
        If RecordUniqueId IsNot Nothing Then
            Return BaseEmploymentHistoryTable.GetRecord(RecordUniqueId, True)
        End If
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

#End Region

End Class

End Namespace
