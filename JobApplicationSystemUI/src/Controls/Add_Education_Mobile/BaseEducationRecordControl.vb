#Region "Imports statements"

Option Strict On
Imports System.Data.SqlClient
Imports System.Math
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data.BaseFilter

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_Education_Mobile

    ''' <summary>
    ''' This control edits one Education row. It binds the row to the form fields, fills the
    ''' applicant drop-down list, saves changes, and builds type-ahead suggestions.
    ''' </summary>
    Public Class BaseEducationRecordControl
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
#Region "Event Handlers"


        ''' <summary>
        ''' This delegate lets the data layer call back into this control's formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Handlers added in code are not kept between requests, so they are attached again on
            ' every load.
            AddHandler CancelButton.Click, AddressOf CancelButton_Click
            AddHandler ApplicationID.SelectedIndexChanged, AddressOf ApplicationID_SelectedIndexChanged
            AddHandler AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
            AddHandler AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
            AddHandler CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
            AddHandler Graduate.TextChanged, AddressOf Graduate_TextChanged
            AddHandler Major.TextChanged, AddressOf Major_TextChanged
            AddHandler Minor.TextChanged, AddressOf Minor_TextChanged
            AddHandler SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
            AddHandler SchoolName.TextChanged, AddressOf SchoolName_TextChanged
        End Sub

        '****************************************************************************************************
        ' This routine get the master record to use for this record.
        '****************************************************************************************************

        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table or grid.
            If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
                ' An ID kept in view state from an earlier bind takes precedence over the query
                ' string, so postbacks keep editing the same record even if the link changes.
                Me.DataSource = EducationTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            Dim pageWhereClause As WhereClause = CreateWhereClause()

            ' If there is no usable "Education" parameter, a blank record is bound and the form
            ' adds a new entry.
            If pageWhereClause Is Nothing OrElse Not pageWhereClause.RunQuery Then
                Me.DataSource = New EducationRecord()
                Return
            End If

            ' Load the data

            Dim recList() As EducationRecord = EducationTable.GetRecords(pageWhereClause, Nothing, 0, 2)

            ' If no record matches, DataSource keeps whatever it held before this call, and
            ' RunQuery is switched off on this clause.
            If (recList.Length = 0) Then

                pageWhereClause.RunQuery = False

                Return
            End If

            ' Only the first match is used. The fetch asks for at most two records.
            Me.DataSource = CType(BaseRecord.Copy(recList(0), False), EducationRecord)
        End Sub

        ' Populate the UI controls using the DataSource
        Public Overrides Sub DataBind()
            '
            ' This page assumes a single record is being edited/added in a form. However, this 
            ' data bind method can be overwritten to include logic to bind the user interface if
            ' an array of records exist in the DataSource.
            '
            MyBase.DataBind()

            ' Session values are cleared before the Set methods run. Otherwise they would
            ' overwrite the values read from the record.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' Load data for each record and table UI control.
            ' Ordering is important because child controls get 
            ' their parent ids from their parent UI controls.

            ' ApplicationID
            Me.SetApplicationID()
            Me.SetApplicationIDLabel()

            ' AttendedFrom
            Me.SetAttendedFrom()
            Me.SetAttendedFromLabel()

            ' AttendedTo
            Me.SetAttendedTo()
            Me.SetAttendedToLabel()

            ' CreditHoursCompleted
            Me.SetCreditHoursCompleted()
            Me.SetCreditHoursCompletedLabel()

            ' Graduate
            Me.SetGraduate()
            Me.SetGraduateLabel()

            ' Major
            Me.SetMajor()
            Me.SetMajorLabel()

            ' Minor
            Me.SetMinor()
            Me.SetMinorLabel()

            ' SchoolLocation
            Me.SetSchoolLocation()
            Me.SetSchoolLocationLabel()

            ' SchoolName
            Me.SetSchoolName()
            Me.SetSchoolNameLabel()

            ' Set default focus
            Me.SetCancelButton()

            ' Only a record that already exists in the table counts as not new. Its ID is kept as
            ' XML in view state so LoadData and Delete can find it on later postbacks.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                If Not DataSource.GetID Is Nothing Then
                    Me.RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If

        End Sub

        '****************************************************************************************************
        ' The following routines set the user configurable properties for the user interface controls. These
        ' properties include the list of items for drop down lists and the join table values.
        '****************************************************************************************************

        ' ApplicationID
        Public Overridable Sub SetApplicationID()
            Dim selValue As String = Nothing

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                selValue = CType(Me.DataSource, EducationRecord).ApplicationID.ToString()
            Else
                ' For a record not yet saved, the applicant comes from the ApplicationID URL
                ' parameter, so a link can preselect it. A saved record always shows its stored
                ' ApplicationID.
                selValue = Me.EvaluateFormula("URL(""ApplicationID"")")
            End If

            ' Populate the ApplicationID list
            PopulateApplicationIDDropDownList(selValue, 100)
        End Sub



        ' AttendedFrom
        Public Overridable Sub SetAttendedFrom()

            ' Add javascript date formatta function.
            AttendedFrom.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
            ' A field the record leaves unset shows the column's default value, formatted the same
            ' way as stored values.
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).AttendedFromSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.AttendedFrom)
                AttendedFrom.Text = formattedValue
            Else
                ' Set default value on the user interface
                AttendedFrom.Text = EducationTable.AttendedFrom.Format(EducationTable.AttendedFrom.DefaultValue)
            End If
            AddHandler AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged

        End Sub

        ' AttendedTo
        Public Overridable Sub SetAttendedTo()

            ' Add javascript date formatta function.
            AttendedTo.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).AttendedToSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.AttendedTo)
                AttendedTo.Text = formattedValue
            Else
                ' Set default value on the user interface
                AttendedTo.Text = EducationTable.AttendedTo.Format(EducationTable.AttendedTo.DefaultValue)
            End If
            AddHandler AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged

        End Sub

        ' CreditHoursCompleted
        Public Overridable Sub SetCreditHoursCompleted()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).CreditHoursCompletedSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.CreditHoursCompleted)
                CreditHoursCompleted.Text = formattedValue
            Else
                ' Set default value on the user interface
                CreditHoursCompleted.Text = EducationTable.CreditHoursCompleted.Format(EducationTable.CreditHoursCompleted.DefaultValue)
            End If
            AddHandler CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged

        End Sub

        ' Graduate
        Public Overridable Sub SetGraduate()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).GraduateSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.Graduate)
                Graduate.Text = formattedValue
            Else
                ' Set default value on the user interface
                Graduate.Text = EducationTable.Graduate.Format(EducationTable.Graduate.DefaultValue)
            End If
            AddHandler Graduate.TextChanged, AddressOf Graduate_TextChanged

        End Sub

        ' Major
        Public Overridable Sub SetMajor()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).MajorSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.Major)
                Major.Text = formattedValue
            Else
                ' Set default value on the user interface
                Major.Text = EducationTable.Major.Format(EducationTable.Major.DefaultValue)
            End If
            AddHandler Major.TextChanged, AddressOf Major_TextChanged

        End Sub

        ' Minor
        Public Overridable Sub SetMinor()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).MinorSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.Minor)
                Minor.Text = formattedValue
            Else
                ' Set default value on the user interface
                Minor.Text = EducationTable.Minor.Format(EducationTable.Minor.DefaultValue)
            End If
            AddHandler Minor.TextChanged, AddressOf Minor_TextChanged

        End Sub

        ' SchoolLocation
        Public Overridable Sub SetSchoolLocation()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).SchoolLocationSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.SchoolLocation)
                SchoolLocation.Text = formattedValue
            Else
                ' Set default value on the user interface
                SchoolLocation.Text = EducationTable.SchoolLocation.Format(EducationTable.SchoolLocation.DefaultValue)
            End If
            AddHandler SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged

        End Sub

        ' SchoolName
        Public Overridable Sub SetSchoolName()
            If Not DataSource Is Nothing AndAlso CType(DataSource, EducationRecord).SchoolNameSpecified Then
                Dim formattedValue As String = CType(DataSource, EducationRecord).Format(EducationTable.SchoolName)
                SchoolName.Text = formattedValue
            Else
                ' Set default value on the user interface
                SchoolName.Text = EducationTable.SchoolName.Format(EducationTable.SchoolName.DefaultValue)
            End If
            AddHandler SchoolName.TextChanged, AddressOf SchoolName_TextChanged

        End Sub

        '****************************************************************************************************
        '  The following routines set the labels.
        '****************************************************************************************************
        ' ApplicationID
        Public Overridable Sub SetApplicationIDLabel()

        End Sub
        ' AttendedFrom
        Public Overridable Sub SetAttendedFromLabel()

        End Sub
        ' AttendedTo
        Public Overridable Sub SetAttendedToLabel()

        End Sub
        ' CreditHoursCompleted
        Public Overridable Sub SetCreditHoursCompletedLabel()

        End Sub
        ' Graduate
        Public Overridable Sub SetGraduateLabel()

        End Sub
        ' Major
        Public Overridable Sub SetMajorLabel()

        End Sub
        ' Minor
        Public Overridable Sub SetMinorLabel()

        End Sub
        ' SchoolLocation
        Public Overridable Sub SetSchoolLocationLabel()

        End Sub
        ' SchoolName
        Public Overridable Sub SetSchoolNameLabel()

        End Sub
        '****************************************************************************************************
        '   The following resets the header controls.
        '****************************************************************************************************

        Public Overridable Sub ResetControl()

        End Sub
        '
        ' Evaluate formula 
        '
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                  ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                  ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' When no evaluator is passed in, a new one is built for this call.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Variables are cleared first so values from an earlier call on a reused evaluator do
            ' not carry over.
            e.Variables.Clear()
            If (Not variables Is Nothing) Then
                Dim ie As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()

                While (ie.MoveNext())
                    e.Variables.Add(ie.Current.Key, ie.Current.Value)
                End While
            End If

            ' Formulas run against this control's record unless a different record is passed in.
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)

            ' A null result becomes an empty string, never Nothing.
            If (result Is Nothing) Then
                Return ""
            End If

            ' Format the results if a format is provided
            If (Not String.IsNullOrEmpty(format)) Then
                ' The format is applied only when the formula contains no Format( call, so a
                ' result is never formatted twice.
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                    Return Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If

            Return result.ToString()
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
                 ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                 ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

        '***********************************************************************
        ' The following function allows you to register a post back control
        ' if you are using controls other than the standard button control, 
        ' ImageButton and LinkButton control.
        '***********************************************************************
        Public Overridable Sub RegisterPostback()

        End Sub

        ' Saves the data from the UI controls to the database. The actions taken depend on the type of
        ' edit controls and what the user has changed. Override this routine in your subclass 
        ' of this base class to preform the save. 
        Public Overridable Sub SaveData()

            ' The stored record is loaded again before the form values are applied. This way the
            ' edits land on the current record, or on a new blank one when there is no ID.
            LoadData()
            Validate()
            GetUIData()
            ' The record is written only when some field differs from what was loaded, so an
            ' unchanged form causes no write.
            If DataSource.IsAnyValueChanged Then
                DataSource.Save()
            End If
            ' Resetting will cause the tables to reload their data from the database during PreRender.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub
        '
        ' Every data entry control sets an appropriate value in its corresponding 
        ' field in the data record object.
        ' 
        Public Overridable Sub GetUIData()
            GetApplicationID()
            GetAttendedFrom()
            GetAttendedTo()
            GetCreditHoursCompleted()
            GetGraduate()
            GetMajor()
            GetMinor()
            GetSchoolLocation()
            GetSchoolName()
        End Sub

        ' Get the data for ApplicationID
        Public Overridable Sub GetApplicationID()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicationID), EducationTable.ApplicationID)

        End Sub
        ' Get the data for AttendedFrom
        Public Overridable Sub GetAttendedFrom()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.AttendedFrom.Text, EducationTable.AttendedFrom)

        End Sub
        ' Get the data for AttendedTo
        Public Overridable Sub GetAttendedTo()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.AttendedTo.Text, EducationTable.AttendedTo)

        End Sub
        ' Get the data for CreditHoursCompleted
        Public Overridable Sub GetCreditHoursCompleted()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.CreditHoursCompleted.Text, EducationTable.CreditHoursCompleted)

        End Sub
        ' Get the data for Graduate
        Public Overridable Sub GetGraduate()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.Graduate.Text, EducationTable.Graduate)

        End Sub
        ' Get the data for Major
        Public Overridable Sub GetMajor()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.Major.Text, EducationTable.Major)

        End Sub
        ' Get the data for Minor
        Public Overridable Sub GetMinor()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.Minor.Text, EducationTable.Minor)

        End Sub
        ' Get the data for SchoolLocation
        Public Overridable Sub GetSchoolLocation()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.SchoolLocation.Text, EducationTable.SchoolLocation)

        End Sub
        ' Get the data for SchoolName
        Public Overridable Sub GetSchoolName()
            ' Retrieve the value of the control and set it in the
            ' corresponding Record Object 
            Me.DataSource.Parse(Me.SchoolName.Text, EducationTable.SchoolName)

        End Sub

        ' The following functions build the filters for the SQL queries run by this control.
        Public Overridable Function CreateWhereClause() As WhereClause

            ' InnerFilter is cleared on the shared table instance so a filter set elsewhere does
            ' not narrow this lookup.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            ' CreateWhereClause() Autogenerated for 'Education' object using the 'ID' column. 
            Dim qsID As String = Me.Page.Request.QueryString("Education")
            ' The "Education" parameter is encrypted in the link. It is read, decrypted, and
            ' rejected if it is missing or blank, before or after decryption.
            If qsID Is Nothing OrElse qsID.Trim = "" Then
                Return Nothing
            End If

            qsID = Me.Page.Decrypt(qsID)

            If qsID Is Nothing OrElse qsID.Trim = "" Then
                Return Nothing
            End If
            ' The decrypted key is kept in session under a page-specific name so other code on
            ' this page can read it.
            System.Web.HttpContext.Current.Session("QueryString in Add-Education-Mobile") = qsID
            ' The key may be an XML key value or a plain ID. Either way it filters on ID0 with
            ' equality.
            If KeyValue.IsXmlKey(qsID) Then
                'XML Key
                Dim pk As KeyValue = KeyValue.XmlToKey(qsID)

                ' set where clause for ID0
                wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValueString(EducationTable.ID0))
            Else
                'Not standard single XML Key, just pass the where clause
                wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qsID)
            End If

            Return wc
        End Function


        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            EducationTable.Instance.InnerFilter = Nothing ' NOTE: This may cause the WHERE statement to be ignored
            ' CreateWhereClause() Autogenerated for 'Education' object not using the Lookup Search.
            Dim wc As WhereClause = New WhereClause()

            Return wc
        End Function

        ''' <summary>
        ''' Format suggestions displayed in the type-ahead dropdown list
        ''' </summary>
        ''' <param name="prefixText">prefix text entered by user</param>
        ''' <param name="resultItem">A single search result</param>
        ''' <param name="columnLength">Length limit suggestion string can display</param>
        ''' <param name="AutoTypeAheadDisplayFoundText">Option to specify where the matched found string is located within the suggestion</param>
        ''' <param name="autoTypeAheadSearch">Indicates whether to display suggestions based on words that start with search string or contain search string</param>
        ''' <param name="AutoTypeAheadWordSeparators">Regular expression used to 'break' string into words </param>
        ''' <param name="resultList">Result list of processed suggestions</param>
        ''' <returns>boolean true or false</returns>
        ''' <remarks></remarks>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                            ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                            ByVal autoTypeAheadSearch As String, _
                                            ByVal AutoTypeAheadWordSeparators As String, _
                                            ByVal resultList As ArrayList) As Boolean

            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, _
                        autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
                                                      ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
                                                      ByVal autoTypeAheadSearch As String, _
                                                      ByVal AutoTypeAheadWordSeparators As String, _
                                                      ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            'Check for first occurence of search string in entire result string
            Dim indexOfSearchText As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim newDisplayText As String = ""
            Dim rtn As Boolean = False
            Dim matchFound As Integer = 0
            Dim isMatchFound As Boolean = False

            'To display words that start with the search string in type-ahead suggestions section 
            'Word separators maybe configured from web.config
            'If word separator is missing word is treated as part of the word that occurs before the word separator
            'E.g. consider a string "this,that","th"-->"this,that" is considered as one word and thus will not show up
            'in suggestions.
            'If the search string is not found at the beginning of a word, check for the first occurence of search string
            'that is located at the beginning of a word, e.g. this,that, is,then -> search string "th"
            'displays--> "than" followed by "the"
            If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfSearchText <> 0) Then
                ' AutoTypeAheadWordSeparators is used as a regex fragment placed in front of
                ' prefixText, so a match marks where the prefix follows a separator.
                Dim wordRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If wordRegex.IsMatch(resultItem) Then
                    indexOfSearchText = wordRegex.Match(resultItem).Index
                    isMatchFound = True 'to handle multiple match conditions

                End If
                If indexOfSearchText >= 0 AndAlso resultItem(indexOfSearchText).ToString() <> " " Then
                    Dim regex2 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If regex2.IsMatch(resultItem) Then
                        indexOfSearchText = regex2.Match(resultItem).Index
                        isMatchFound = True 'to handle multiple match conditions

                    End If
                End If
            End If
            'Build new display text only if search string is found at the beginning of a word or if search option
            'selected is "anywhereinstring" 
            If (indexOfSearchText = 0 Or isMatchFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

                Dim regexDisplayTextStartsWith As Regex

                'Display text station is at the beginning of the matched string
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

                    regexDisplayTextStartsWith = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If regexDisplayTextStartsWith.IsMatch(resultItem) Then
                            indexOfSearchText = regexDisplayTextStartsWith.Match(resultItem).Index
                            isMatchFound = True

                        End If
                    End If
                    ' For example, "Central State University" is 24 characters. With a match at 8
                    ' and columnLength 30, 24 - 8 = 16 fits, so the text from index 8 is shown:
                    ' "State University".
                    If Len(resultItem) - indexOfSearchText <= columnLength Then
                        If indexOfSearchText = 0 Then
                            'When the search string is found at the beginning of a word
                            ' truncate the result from that point
                            newDisplayText = resultItem
                        Else
                            'When returned result is less than max. no. of terms to be displayed
                            'consider the entire string (truncate only after the match is found)
                            newDisplayText = resultItem.Substring(indexOfSearchText)
                        End If
                    Else

                        ' When the rest of the text is too long, the cut is made at whole words,
                        ' from the match onward, within columnLength characters.
                        newDisplayText = (StringUtils.GetSubstringWithWholeWords(resultItem, _
                                                            indexOfSearchText, _
                                                            indexOfSearchText + columnLength, StringUtils.Direction.Forward))
                    End If
                    'Display text is in the middle of the matched string
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

                    ' CType rounds to even, so columnLength 30 gives 15 and columnLength 25 gives
                    ' 12.
                    Dim middleLen As Integer = CType(columnLength / 2, Integer)
                    If Len(resultItem) <= columnLength Then
                        newDisplayText = resultItem
                    Else

                        ' When the match sits at the end of the text, or too few characters follow
                        ' it, the window is the last columnLength characters.
                        If indexOfSearchText + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - indexOfSearchText < middleLen Then
                            newDisplayText = (StringUtils.GetSubstringWithWholeWords(resultItem, _
                            Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward))
                        ElseIf indexOfSearchText <= middleLen Then
                            newDisplayText = (StringUtils.GetSubstringWithWholeWords(resultItem, _
                                        0, columnLength, StringUtils.Direction.Forward))
                        Else
                            ' Otherwise the window is centred on the match, starting middleLen
                            ' characters before it.
                            newDisplayText = (StringUtils.GetSubstringWithWholeWords(resultItem, _
                                        indexOfSearchText - middleLen, indexOfSearchText - middleLen + columnLength, StringUtils.Direction.Both))
                        End If

                    End If
                ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then

                    ' The end point is moved to the first whitespace after the end of the match, or to
                    ' the end of the text. For "Central State University" with a match at 8, the
                    ' next space is at 13, so the result is "Central State".
                    Dim regexEndingText As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfSearchText, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfSearchText + 1) Else endOfMatch = indexOfSearchText + 1
                    If regexEndingText.IsMatch(resultItem, endOfMatch) Then
                        indexOfSearchText = regexEndingText.Match(resultItem, endOfMatch).Index
                    Else
                        indexOfSearchText = resultItem.Length
                    End If
                    'If indexOfSearchText value is incorrect just take up whole string
                    If indexOfSearchText > Len(resultItem) Then
                        indexOfSearchText = Len(resultItem)
                    End If
                    If indexOfSearchText <= columnLength Then
                        newDisplayText = resultItem.Substring(0, indexOfSearchText)
                    Else
                        newDisplayText = (StringUtils.GetSubstringWithWholeWords(resultItem, _
                        indexOfSearchText - columnLength, indexOfSearchText, StringUtils.Direction.Backward))
                    End If
                End If
                'To handle cases where there are two keywords separated by other words
                'i.e. "mum,hello,animal" search string "mum ani"
                'only display textStartsFrom match 
                matchFound = newDisplayText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' The cut may have dropped the prefix, for example when search words are split by
                ' other words. Such a suggestion is rejected.
                If matchFound < 0 Then
                    Return False
                End If
                'If there is a match, do not display any text before this match 
                'this accounts for issues when typing in the search text
                'Also if text in earlier rows contain part of the match,
                'matched text in the 2nd row would not be displayed
                'E.g. row1: This initiative
                ' row2: soldier is getting up
                '*** To increase performance checks have been put in to verify if a new line characters are present
                'if new line character does not exist, regular expression check is not performed
                Dim newLineCheck As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim indexOfNewLineCharFromStart As Integer = -1
                Dim indexOfNewLineCharFromEnd As Integer = -1
                ' This cuts at the first line break at or after the match, so only the rest of
                ' that line stays.
                If newLineCheck.IsMatch(newDisplayText, matchFound) Then
                    indexOfNewLineCharFromStart = newLineCheck.Match(newDisplayText, matchFound).Index
                End If
                'if match is found, is there a new line character 
                If indexOfNewLineCharFromStart > -1 Then
                    'truncate everything before and including this character
                    newDisplayText = newDisplayText.Substring(0, indexOfNewLineCharFromStart)
                End If

                Dim newLineCheckFromEnd As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

                ' This searches right to left from the match for the line break before it, and
                ' drops that break and all text before it. For example, "Row one" + vbLf + "State
                ' Univ" with a match at 8 becomes "State Univ".
                If newLineCheckFromEnd.IsMatch(newDisplayText, matchFound) Then
                    indexOfNewLineCharFromEnd = newLineCheckFromEnd.Match(newDisplayText, matchFound).Index
                End If
                'if match is found, is there a new line character 
                If indexOfNewLineCharFromEnd > -1 Then
                    'truncate everything before and including this character
                    newDisplayText = newDisplayText.Substring(indexOfNewLineCharFromEnd + newLineCheckFromEnd.Match(newDisplayText, matchFound).Length)
                End If

                'add to the result list only if a match is found
                If Not String.IsNullOrEmpty(newDisplayText) Then
                    ' Duplicate suggestions are skipped. The return value is True only when a new
                    ' entry was added.
                    If Not resultList.Contains(newDisplayText) Then
                        resultList.Add(newDisplayText)
                        rtn = True
                    End If

                End If
            End If
            Return rtn
        End Function


        '***********************************************************************
        ' Validates the data on the page.
        '  Note: When overriding Validate() in a derived class, you should 
        ' 		call Page.Validate() first.
        '
        ' To display a user-defined validation message, call the Page's 
        ' SetErrorMessage(<<string>>) method, and then set Page.IsPageValid 
        ' to False .
        '
        ' To display the defaut error message, call the Page's
        ' SetDefaultErrorMessage() method and then set Page.IsPageValid 
        ' to False.  The default message is retrieved from the 
        ' JavaScriptLocalizationStrings.xml file.
        ' 
        '***********************************************************************
        Public Overridable Sub Validate()

            ' The primary purpose for the Validate() method is to 
            'validate the user interface inputs. 
            '		System-wide validations (e.g. validations
            'that check relationships between sub-records) should be performed in 
            'the SaveData() method 
            '		Record-specific validations (e.g. throwing an error when 
            'a field value is not a multiple of 3) should be performed in the
            'ValidateData() of the record subclass

        End Sub

        Public Overridable Sub Delete()

            ' A record that was never saved has nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If

            ' Delete record(s) from the database. Retrieve the record key 
            ' from the RecordUniqueId. Note for a composite key, RecordUniqueId
            ' will contain all the parts of key separated by "&". The following
            ' logic handles both single and composite keys.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            EducationTable.DeleteRecord(pk)

        End Sub
        '***********************************************************************
        ' Set the viewstate on the Page.
        ' Make sure that the record is still the same.
        '***********************************************************************
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Reloading and binding run inside one database transaction, and EndTransaction runs
            ' in Finally so the transaction is closed even when an error occurs.
            Try
                ' Use Database transactions.
                DbUtils.StartTransaction()


                ' This code is used to load the record and fill the user interface controls.
                RegisterPostback()

                ' If the Cancel button was clicked or if the record being edited was deleted, then
                ' don't reload the record.

                If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load data from database.
                    LoadData()
                    ' Re-Bind the data source to the UI controls.
                    DataBind()


                End If



            Catch ex As Exception
                ' Any exception is shown to the user as a browser alert instead of failing the
                ' page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try


        End Sub

        '****************************************************************************************************
        ' This function handles saving the controls values to the session
        ' In order to save controls' values to the session, in the aspx file add the AlwaysEnableViewState=true attribute. 
        '****************************************************************************************************
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

        End Sub


        '****************************************************************************************************
        ' This function clears the controls with the session values.
        ' The controls should be cleared before record edit functions are called. Else, the control 
        ' value will be overwritten by the record.
        ' In order to save controls' values to the session, in the aspx file add the AlwaysEnableViewState=true attribute. 
        '****************************************************************************************************
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

        End Sub


        '****************************************************************************************************
        ' This function handles setting the view state.
        ' In order to save controls' values to the session, in the aspx file add the AlwaysEnableViewState=true attribute. 
        '****************************************************************************************************
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)

            If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
                ' The value was written with Boolean.ToString, so it is "True" or "False" and
                ' parses back. A missing or blank entry leaves IsNewRecord as it is.
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)

            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub


        '****************************************************************************************************
        ' This function handles restoring the view state.
        ' In order to save controls' values to the session, in the aspx file add the AlwaysEnableViewState=true attribute. 
        '****************************************************************************************************
        Protected Overrides Function SaveViewState() As Object
            ' These values must be stored before MyBase.SaveViewState runs. Values set after that
            ' call are not part of the saved state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum


            Return MyBase.SaveViewState()

        End Function


        '***********************************************************************
        ' This function sets the default focus.
        '***********************************************************************
        Public Overridable Sub SetCancelButton()

        End Sub


        ' This is a helper function that returns the where clause
        ' for the drop down list ApplicationID
        Public Overridable Function CreateWhereClause_ApplicationIDDropDownList() As WhereClause
            ' An empty clause applies no filter, so every applicant qualifies, up to maxItems.
            Dim wc As WhereClause = New WhereClause()

            Return wc

        End Function


        Protected Overridable Sub PopulateApplicationIDDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

            ' The list is rebuilt on every bind. Clearing it first stops items from piling up
            ' across binds.
            Me.ApplicationID.Items.Clear()
            'If appropriate, add a --PLEASE SELECT-- item to the top of the list
            Me.ApplicationID.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            Dim wc As WhereClause = Me.CreateWhereClause_ApplicationIDDropDownList()
            Dim sortOrder As OrderBy = New OrderBy(False, False)
            ' Applicants are listed by last name, then first name, both ascending.
            sortOrder.Add(ApplicationsTable.LastName, OrderByItem.OrderDir.Asc)
            sortOrder.Add(ApplicationsTable.FirstName, OrderByItem.OrderDir.Asc)
            Dim values() As ApplicationsRecord = Nothing
            ' An override of CreateWhereClause_ApplicationIDDropDownList can turn RunQuery off. In
            ' that case the list holds only the placeholder, plus any selected value added below.
            If wc.RunQuery Then
                Dim itemCount As Integer = 0


                Dim offset As Integer = 0
                Dim alreadySeen As ArrayList = New ArrayList()
                Do
                    values = ApplicationsTable.GetRecords(wc, sortOrder, offset, maxItems)
                    For Each itemValue As ApplicationsRecord In values
                        ' Create the item and add to the list.
                        Dim value As String = Nothing
                        Dim text As String = Nothing


                        If itemValue.ID0Specified Then
                            value = itemValue.ID0.ToString()

                            'ensure that the value is within the Dropdown column length limitation
                            If itemCount < maxItems AndAlso Me.ApplicationID.Items.FindByValue(value) Is Nothing Then
                                'ensure that the text is within the Dropdown column length limitation
                                Dim expandableFK As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EducationTable.ApplicationID)
                                If expandableFK AndAlso EducationTable.ApplicationID.IsApplyDisplayAs Then
                                    text = EducationTable.GetDFKA(itemValue, EducationTable.ApplicationID)
                                End If

                                ' The text falls back in order: the display-as text of the foreign
                                ' key, then the formatted ID0, then the raw value. Or evaluates
                                ' both sides, which is harmless here because neither side has
                                ' effects.
                                If Not expandableFK Or String.IsNullOrEmpty(text) Then
                                    text = itemValue.Format(ApplicationsTable.ID0)
                                End If
                                If text Is Nothing OrElse text.Trim() = "" Then
                                    text = value
                                End If

                                If IsNothing(text) Then
                                    text = String.Empty
                                End If
                                text = text.Trim()
                                ' Display text is capped at 50 characters plus "...", so a
                                ' 60-character name shows as 53 characters.
                                If (text.Length > 50) Then
                                    text = (text.Substring(0, 50) + "...")
                                End If

                                ' Entries that share a display text are told apart by ID. When
                                ' text is already in the list, the existing item and the new item
                                ' both get " (ID value)" appended. For example, two "Smith, John"
                                ' rows with IDs 12 and 40 become "Smith, John (ID 12)" and "Smith,
                                ' John (ID 40)". The ID part is cut to 38 characters.
                                Dim existingListItem As ListItem = Me.ApplicationID.Items.FindByText(text)
                                If Not IsNothing(existingListItem) Then
                                    ' alreadySeen keeps the bare text. A third row with the same
                                    ' text no longer finds the renamed item by text, but it still
                                    ' gets its suffix through this list.
                                    alreadySeen.Add(text)
                                    If Not String.IsNullOrEmpty(existingListItem.Value) Then
                                        existingListItem.Text = text & " (ID " & existingListItem.Value.Substring(0, Math.Min(existingListItem.Value.Length, 38)) & ")"
                                    End If
                                End If
                                Dim currentListItem As ListItem = New ListItem(text, value)
                                Me.ApplicationID.Items.Add(currentListItem)
                                If alreadySeen.Contains(text) AndAlso Not String.IsNullOrEmpty(value) Then
                                    currentListItem.Text = (text & " (ID " & value.Substring(0, Math.Min(value.Length, 38)) & ")")
                                End If
                                itemCount += 1
                            End If
                        End If

                    Next itemValue
                    ' The loop fetches one batch of up to maxItems records per pass, and offset
                    ' advances by one per batch, so it is passed as a batch number, not a row
                    ' count. The loop stops when a batch comes back short, meaning no more
                    ' records, or when maxItems distinct entries have been added. With maxItems
                    ' 100, a first batch of 100 that yields only 97 new values fetches a second
                    ' batch.
                    offset += 1
                Loop While ((values.Length = maxItems) AndAlso (itemCount < maxItems))
            End If


            ' The value to select may be outside the loaded page of applicants, or may match only
            ' by display text. If neither the value nor the display text matches an item, the
            ' applicant is looked up by ID0 so the current choice still shows in the list.
            If (Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "") AndAlso Not MiscUtils.SetSelectedValue(Me.ApplicationID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicationID, selectedValue) Then
                Dim pkOrlistWc As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, CType(Nothing, BaseFilter()))
                Dim listWc As WhereClause = New WhereClause()
                pkOrlistWc.AddFilter(New ColumnValueFilter(ApplicationsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
                listWc.AddFilter(pkOrlistWc, CompoundFilter.CompoundingOperators.And_Operator)

                Try
                    ' This fetches at most one record, because ID0 is compared for equality.
                    Dim vals() As ApplicationsRecord = ApplicationsTable.GetRecords(listWc, New OrderBy(False, False), 0, 1)

                    If vals IsNot Nothing AndAlso vals.Length = 1 Then
                        Dim itemValue As ApplicationsRecord = vals(0)
                        Dim value As String = Nothing
                        Dim text As String = Nothing
                        If itemValue.ID0Specified Then
                            value = itemValue.ID0.ToString()

                            Dim expandableFK As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EducationTable.ApplicationID)

                            If expandableFK AndAlso EducationTable.ApplicationID.IsApplyDisplayAs Then
                                text = EducationTable.GetDFKA(itemValue, EducationTable.ApplicationID)
                            End If

                            If Not expandableFK Or String.IsNullOrEmpty(text) Then
                                text = itemValue.Format(ApplicationsTable.ID0)
                            End If
                            If text Is Nothing OrElse text.Trim() = "" Then
                                text = value
                            End If
                            ' This puts the looked-up applicant into the list as the selected
                            ' item, using the same text fallbacks as the main loop.
                            MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(text, value))
                        End If

                    End If
                Catch ex As Exception
                    'The selectedValue no longer references a valid record, skip setting it
                End Try
            End If


        End Sub

        '***********************************************************************
        ' Event handler for Cancel Button that is fired when the 
        ' button is clicked.
        ' NOTE: This code will not be regenerated. If you would like to regenerate
        ' this logic, delete this method and run the generator. You may leave other
        ' methods - just delete this one.
        '***********************************************************************
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            'Enter your code here 
            Dim shouldRedirect As Boolean = True
            Try
                'The following code sets the page to be redirected
                'This code should be modified to account for the application's logic
                If Not Me.Page.Request("target") = "" Then
                    shouldRedirect = False
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If

            Catch ex As Exception
                Page.ErrorOnPage = True


                ' After an error the page stays put so the alert can show.
                shouldRedirect = False

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try


            If Not shouldRedirect Then
                Return
            End If
            ' Control values are saved to session before going back, so the earlier page can
            ' restore its state.
            Page.ShouldSaveControlsToSession = True
            Page.RedirectBack()

        End Sub

        Protected Overridable Sub ApplicationID_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            Dim newSelectedValue As String = CType(Page.Session(Me.ApplicationID.ClientID & "_SelectedValue"), String)
            Dim newSelectedText As String = CType(Page.Session(Me.ApplicationID.ClientID & "_SelectedDisplayText"), String)

            ' Other code puts these session values in place, keyed by the list's ClientID. In
            ' Visual Basic, Nothing compares equal to "", so a missing value counts as empty and
            ' nothing is added.
            If (newSelectedText <> "") AndAlso (newSelectedValue <> "") Then
                Me.ApplicationID.Items.Add(New ListItem(newSelectedText, newSelectedValue))
                ' The new item is added last, so the last index selects it.
                Me.ApplicationID.SelectedIndex = Me.ApplicationID.Items.Count - 1

                ' The values are removed after use, so the new item is added only once.
                Page.Session.Remove(Me.ApplicationID.ClientID & "_SelectedValue")
                Page.Session.Remove(Me.ApplicationID.ClientID & "_SelectedDisplayText")
            End If
        End Sub

        Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub
        Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

            ' Enter your code here.

        End Sub

#End Region

#Region "Methods, Properties, and Events"

#Region "Methods and Properties"
        ' Use this property to save cached search filters declared on the page
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable = New Hashtable()

        ' Property for unique identifier specific to the record.
        Public Property [RecordUniqueId]() As String
            Get
                ' The ID lives in view state so it survives postbacks without another database
                ' read.
                Return CType(Me.ViewState("BaseEducationRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEducationRecordControl_Rec") = value
            End Set
        End Property

        ' Property for the data source.
        Public Overloads Property [DataSource]() As EducationRecord
            Get
                Return CType(Me._DataSource, EducationRecord)
            End Get
            Set(ByVal Value As EducationRecord)
                Me._DataSource = value
            End Set
        End Property


        ' Properties to maintain information about the page and the search results.
        Private _checkSum As String
        Overridable Property [CheckSum]() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal Value As String)
                Me._checkSum = value
            End Set
        End Property

        Private _TotalPages As Integer
        Public Property [TotalPages]() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal Value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer
        Public Property [PageIndex]() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                Me._PageIndex = Value
            End Set
        End Property

        Private _PageSize As Integer
        Public Property [PageSize]() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal Value As Integer)
                Me._PageSize = Value
            End Set
        End Property

        Private _TotalRecords As Integer
        Public Property [TotalRecords]() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal Value As Integer)

                ' TotalPages is derived here, so PageSize must be set before TotalRecords. For
                ' example, 45 records with PageSize 10 give 5 pages. A PageSize of 0 leaves
                ' TotalPages unchanged.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CType(Math.Ceiling((CType(value, Double) / CType(Me.PageSize, Double))), Integer)
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
        Public Property [DisplayLastPage]() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal Value As Boolean)
                Me._DisplayLastPage = Value
            End Set
        End Property

#End Region 'Methods and Properties

#Region "Helper Properties"


        Public ReadOnly Property [ApplicationID]() As System.Web.UI.WebControls.DropDownList
            Get
                ' Each access searches the control tree by ID. It gives Nothing if no control has
                ' that ID, and throws if the control has another type.
                Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationID"), System.Web.UI.WebControls.DropDownList)
            End Get
        End Property
        Public ReadOnly Property [ApplicationIDLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [AttendedFrom]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [AttendedFromLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [AttendedTo]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedTo"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [AttendedToLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [CancelButton]() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property [CreditHoursCompleted]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [CreditHoursCompletedLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [Graduate]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Graduate"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [GraduateLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "GraduateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [Major]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Major"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [MajorLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "MajorLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [Minor]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Minor"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [MinorLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "MinorLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [SchoolLocation]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [SchoolLocationLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [SchoolName]() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property [SchoolNameLabel]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property [Title]() As System.Web.UI.WebControls.Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

#End Region 'Helper Properties


#Region "Override Methods"

        ' This overrides the BasePanel ModifyRedirectURL so that each type of record data source
        ' can set its URL parameters.
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' It is ok at this stage if we can't find the record
            End Try

            ' A URL with {…} placeholders needs a record to fill them. Because GetRecord falls
            ' back to a blank record, this throws only when GetRecord fails or an override returns
            ' Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As EducationRecord = Nothing

            Try
                rec = Me.GetRecord()

            Catch

            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            ' If session values are excluded, the extra False is passed to the evaluation.
            If includeSession Then
                Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
            End If

            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End Function

        ''' <summary>
        ''' This never returns Nothing. When nothing is bound or kept in RecordUniqueId, a blank record stands in.
        ''' </summary>
        Public Overridable Function GetRecord() As EducationRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
                Return EducationTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return New EducationRecord()

        End Function

        Public Overloads ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The host page must derive from BaseApplicationPage, or this cast throws.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

        ' End of Override Methods

#End Region 'Overrides Methods


#End Region 'Methods, Properties, and Events

    End Class

#Region "Helper Classes"


#End Region

End Namespace
