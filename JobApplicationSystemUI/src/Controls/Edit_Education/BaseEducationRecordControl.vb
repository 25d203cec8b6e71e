#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Data.BaseFormulaUtilsGen


#End Region

  
Namespace Controls.Edit_Education

  
Public Class BaseEducationRecordControl
        Inherits BaseApplicationRecordControl


#Region "Delegates"

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate

#End Region

#Region "Member Variables"

        Private _PreviousUIData As Hashtable = New Hashtable
        Private _checkSum As String
        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _PageSize As Integer
        Private _TotalRecords As Integer
        Private _DisplayLastPage As Boolean


#End Region

#Region "Constructor"

        ''' <summary>
        ''' The public delegate points at this control's EvaluateFormula, so callers holding it
        ''' evaluate formulas against this control's record.
        ''' </summary>
        Public Sub New()

            Me.EvaluateFormulaDelegate = AddressOf EvaluateFormula
        End Sub

#End Region

#Region "Event Handlers"

        
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Init

        End Sub

        
    ''' <summary>
    ''' Handlers are wired on every load because dynamically added handlers do not persist across
    ''' requests.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Load


            ' Setup the event handlers.
            AddHandler Me.ApplicationID.SelectedIndexChanged, AddressOf ApplicationID_SelectedIndexChanged
            AddHandler Me.AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
            AddHandler Me.AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
            AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
            AddHandler Me.Graduate.TextChanged, AddressOf Graduate_TextChanged
            AddHandler Me.Major.TextChanged, AddressOf Major_TextChanged
            AddHandler Me.Minor.TextChanged, AddressOf Minor_TextChanged
            AddHandler Me.SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
            AddHandler Me.SchoolName.TextChanged, AddressOf SchoolName_TextChanged
            ' End Setup

        End Sub

#End Region

#Region "Public Methods"

        
        Public Overridable Sub LoadData()
            ' Load from the RecordUniqueId, if it is specified
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' Once DataBind has stored the key of an existing record in ViewState, every later
                ' load uses that key and does not read the query string again.
                Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            ' Load data from the database by building a where clause.
            Dim wc As WhereClause = Me.CreateWhereClause()
            Dim p As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)
            If Not p Is Nothing Then
                p.visible = True
            End If

            ' With no query to run, an empty EducationRecord is bound so the Set methods can fill
            ' controls with column defaults, but the panel stays hidden and SaveData will skip it.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' There is no data to be loaded.

                Me.DataSource = New EducationRecord()
                ' Initial record in edit record page, set to not visible
                If Not p Is Nothing
                   p.visible = False
                End If

                Return
            End If

            ' Load the actual record, if one is found.

            Dim recList() As EducationRecord = BaseEducationTable.GetRecords(wc, Nothing, 0, 2)

            ' At most two rows are requested and only the first is used; if nothing matched, the
            ' panel is hidden, which also makes SaveData return without saving.
            If (recList.Length = 0) Then
                wc.RunQuery = False
                If Not p Is Nothing Then
                   p.Visible = False
                End If
            Else
                ' The row found by the where clause is fetched again by its own key, so the bound
                ' record is loaded the same way as the RecordUniqueId path.
                Me.DataSource = BaseEducationTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            End If
        End Sub

        
        Public Overrides Sub DataBind()
            MyBase.DataBind()

        ' Session-held control values are cleared before the null check, so they are cleared even
        ' when there is nothing to bind.
        ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

        SetApplicationID()
        SetApplicationIDLabel()
        SetAttendedFrom()
        SetAttendedFromLabel()
        SetAttendedTo()
        SetAttendedToLabel()
        SetCreditHoursCompleted()
        SetCreditHoursCompletedLabel()
        SetGraduate()
        SetGraduateLabel()
        SetMajor()
        SetMajorLabel()
        SetMinor()
        SetMinorLabel()
        SetSchoolLocation()
        SetSchoolLocationLabel()
        SetSchoolName()
        SetSchoolNameLabel()

            ' The record counts as new unless it already exists in the database; this flag goes
            ' into ViewState and makes Delete do nothing for an unsaved record.
            Me.IsNewRecord = true

            ' An existing record is not new.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' If this is an existing record, then remember its key.
                If Not Me.DataSource.GetId Is Nothing Then
                    ' Storing the key here is what lets LoadData, GetRecord and Delete find the
                    ' same record on later postbacks.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If

            End If

            Dim shouldResetControl As Boolean = False

        ' End DataBind

        End Sub

        
        Public Overridable Sub SetApplicationID()
            Dim CurrentlySelectedValue As String = Nothing
            ' There are three cases: a stored value is shown; an existing record with no value
            ' shows nothing; a new record starts with the column default.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicationIDSpecified Then
                CurrentlySelectedValue = Me.DataSource.ApplicationID.ToString()
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then  
                CurrentlySelectedValue = Nothing
            Else
                CurrentlySelectedValue = EducationTable.ApplicationID.DefaultValue
            End If
    
            ' An empty value resets the selector to the "Please select" item whose value is
            ' --PLEASE_SELECT--, the same value passed to the popup as EmptyValue below.
            If CurrentlySelectedValue Is Nothing OrElse CurrentlySelectedValue = "" Then
                BaseClasses.Utils.MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            End If


            ' This section allows the user to enter data for a field whose possible choices are contained
            ' in a table related to this one. The user clicks on a picker button and in the popup window specifies
            ' a filter in the Quicksearch box and apply it. Then the user clicks on one of the listed values and
            ' the value gets entered in the edit box via JavaScript.
            Me.ApplicationID.SetFieldMaxLength(50)

            Dim fvc As New Dictionary(Of String, Object)
            Dim evaluator As New FormulaEvaluator(Nothing)

            ' Display the selected item in the QuickEditBox.
            If Not CurrentlySelectedValue Is  Nothing AndAlso CurrentlySelectedValue.Trim <> "" Then
                ' The stored value is first matched against item values, then against display
                ' text, and only if both fail is the related application read from the database.
                Dim result As Boolean = BaseClasses.Utils.MiscUtils.SetSelectedValue(Me.ApplicationID, CurrentlySelectedValue)
                If Not result Then
                    result = BaseClasses.Utils.MiscUtils.SetSelectedDisplayText(Me.ApplicationID, CurrentlySelectedValue)
                End If
                If Not result Then
                    ' if the foreign was not found in the set, explicitly read it from the database
                    Dim filter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                    Dim wc As New WhereClause()
                    filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(ApplicationsTable.ID0, CurrentlySelectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
                    wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

                    ' Any exception from this lookup is caught and ignored, so the selector keeps
                    ' whatever item it already had.
                    Try
                        ' The filter is an equality on the application key, so at most one row is
                        ' requested and exactly one must come back for it to be shown.
                        Dim foreignRecordList() As ApplicationsRecord = ApplicationsTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
                        Dim foreignRecordObjects As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                        If Not foreignRecordList Is Nothing AndAlso _
                            foreignRecordList.Length = 1 Then
                            Dim foreignRecord As ApplicationsRecord = foreignRecordList(0)


                            Dim foreignRecordValue As String = Nothing
                            Dim selectedItemText As String = Nothing
                            If foreignRecord.ID0Specified Then
                                foreignRecordValue = foreignRecord.ID0.ToString()
                                Dim isMlif As Boolean = _
                                EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(EducationTable.ApplicationID)
                                ' The display text falls back in order: the related record's
                                ' display-as text, then the formatted key, then the raw key value,
                                ' so the item never shows an empty label.
                                If isMlif AndAlso EducationTable.ApplicationID.IsApplyDisplayAs Then
                                    selectedItemText = BaseEducationTable.GetDFKA(foreignRecord, EducationTable.ApplicationID)
                                End If
                                If isMlif = False Or String.IsNullOrEmpty(selectedItemText) Then
                                    selectedItemText = foreignRecord.Format(ApplicationsTable.ID0)
                                End If
                                If selectedItemText Is Nothing OrElse selectedItemText.Trim = "" Then
                                    selectedItemText = foreignRecordValue
                                End If
                                MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(selectedItemText, foreignRecordValue))
                            End If
                        End If
                    Catch
                    End Try
                End If
            End If

            Dim baseUrl As String = Me.ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "",True)
            ' Add the relevant information to the url
            baseUrl = Me.Page.ModifyRedirectUrl(baseUrl,"",True)
            ' Target carries this selector's client ID so the popup writes the chosen value back
            ' into it; the other settings are encrypted before they are put in the URL.
            baseUrl = baseUrl & "?Target=" & Me.ApplicationID.ClientID & _
                        "&Formula=" & Me.Page.Encrypt("= LastName + "", "" + FirstName", True) & _
                        "&IndexField=" & Me.Page.Encrypt("ID", True) & _
                        "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & _
                        "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & _
                        "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)
        ' AutoPostBack is passed as a lowercase "true" or "false" so it is a valid JavaScript
        ' boolean, and returning false stops the click's default browser action.
        Me.ApplicationID.Attributes("onClick") = "initializePopupPage(this, '" & baseUrl & "', " & Convert.ToString(Me.ApplicationID.AutoPostBack).toLower & _
                         ", event); return false;"

        End Sub

        
        Public Overridable Sub SetAttendedFrom()
            ' The client-side date helper gets the current culture's short date pattern in lower
            ' case with single quotes removed so they cannot end the JavaScript string early; for
            ' example "M/d/yyyy" becomes "m/d/yyyy".
            Me.AttendedFrom.Attributes.Add("onkeyup", _
            "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & _
            "')")
                

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
                ' A stored value is shown formatted by its column; when there is none, the column
                ' default is formatted the same way.
                Dim value As String = Me.DataSource.Format(EducationTable.AttendedFrom)
                Me.AttendedFrom.Text = value
            Else   
                Me.AttendedFrom.Text = EducationTable.AttendedFrom.Format(EducationTable.AttendedFrom.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.AttendedFrom.TextChanged, AddressOf AttendedFrom_TextChanged
            
        End Sub

        
        Public Overridable Sub SetAttendedTo()
            Me.AttendedTo.Attributes.Add("onkeyup", _
            "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & _
            "')")
                

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.AttendedTo)
                Me.AttendedTo.Text = value
            Else   
                Me.AttendedTo.Text = EducationTable.AttendedTo.Format(EducationTable.AttendedTo.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.AttendedTo.TextChanged, AddressOf AttendedTo_TextChanged
            
        End Sub

        
        Public Overridable Sub SetCreditHoursCompleted()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.CreditHoursCompleted)
                Me.CreditHoursCompleted.Text = value
            Else   
                Me.CreditHoursCompleted.Text = EducationTable.CreditHoursCompleted.Format(EducationTable.CreditHoursCompleted.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf CreditHoursCompleted_TextChanged
            
        End Sub

        
        Public Overridable Sub SetGraduate()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.Graduate)
                Me.Graduate.Text = value
            Else   
                Me.Graduate.Text = EducationTable.Graduate.Format(EducationTable.Graduate.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.Graduate.TextChanged, AddressOf Graduate_TextChanged
            
        End Sub

        
        Public Overridable Sub SetMajor()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.Major)
                Me.Major.Text = value
            Else   
                Me.Major.Text = EducationTable.Major.Format(EducationTable.Major.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.Major.TextChanged, AddressOf Major_TextChanged
            
        End Sub

        
        Public Overridable Sub SetMinor()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.Minor)
                Me.Minor.Text = value
            Else   
                Me.Minor.Text = EducationTable.Minor.Format(EducationTable.Minor.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.Minor.TextChanged, AddressOf Minor_TextChanged
            
        End Sub

        
        Public Overridable Sub SetSchoolLocation()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.SchoolLocation)
                Me.SchoolLocation.Text = value
            Else   
                Me.SchoolLocation.Text = EducationTable.SchoolLocation.Format(EducationTable.SchoolLocation.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.SchoolLocation.TextChanged, AddressOf SchoolLocation_TextChanged
            
        End Sub

        
        Public Overridable Sub SetSchoolName()

            ' Get the current field value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
                Dim value As String = Me.DataSource.Format(EducationTable.SchoolName)
                Me.SchoolName.Text = value
            Else   
                Me.SchoolName.Text = EducationTable.SchoolName.Format(EducationTable.SchoolName.DefaultValue)
            End If

            ' Setup the event handlers
            
            AddHandler Me.SchoolName.TextChanged, AddressOf SchoolName_TextChanged
            
        End Sub

        
        Public Overridable Sub SetApplicationIDLabel()
        
        End Sub
        
        Public Overridable Sub SetAttendedFromLabel()
        
        End Sub
        
        Public Overridable Sub SetAttendedToLabel()
        
        End Sub
        
        Public Overridable Sub SetCreditHoursCompletedLabel()
        
        End Sub
        
        Public Overridable Sub SetGraduateLabel()
        
        End Sub
        
        Public Overridable Sub SetMajorLabel()
        
        End Sub
        
        Public Overridable Sub SetMinorLabel()
        
        End Sub
        
        Public Overridable Sub SetSchoolLocationLabel()
        
        End Sub
        
        Public Overridable Sub SetSchoolNameLabel()
        
        End Sub


        
        Public Overridable Sub ResetControl()
        
        End Sub

        ' This function is used to evaluate formulas.
        ' Returns the evaluated formula as a string, formatted if a format is given.
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Fill in the variables
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim en As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While en.MoveNext
                    e.Variables.Add(en.Current.Key, en.Current.Value)
                End While
            End If

            ' Without an explicit record, formulas are evaluated against this control's own
            ' record.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim value As Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing gives an empty string, not an exception.
            If value Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not call Format( itself, so a
                ' value is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0
                    Return BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If

            Return value.ToString
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        
        Public Overridable Sub RegisterPostback()
        End Sub




        
        ''' <summary>
        ''' The record is reloaded from the database before the posted values are parsed over it, so
        ''' only fields shown on this control are overwritten and all other columns keep their
        ''' stored values.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Make sure that the DataSource is initialized.
            LoadData()

            ' Skip saving if the panel is hidden.
            Dim p As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)
            ' When LoadData found no record it hid this panel, so a hidden panel means there is
            ' nothing to update and the save is skipped.
            If Not IsNothing(p) AndAlso p.Visible = False Then
                Return
            End If


            If (IsNothing(Me.DataSource)) Then
                Return
            End If

            ' Validate runs before any posted value is parsed into the record.
            Me.Validate()

            ' Push data from each Panel control into the Data source.
            Me.GetUIData()

            ' Save the data to the database.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        
        Public Overridable Sub GetUIData()


            Me.GetApplicationID()
            Me.GetAttendedFrom()
            Me.GetAttendedTo()
            Me.GetCreditHoursCompleted()
            Me.GetGraduate()
            Me.GetMajor()
            Me.GetMinor()
            Me.GetSchoolLocation()
            Me.GetSchoolName()


        'GetUIData
        End Sub


        
        ' Retrieve data from ApplicationID and populate Data Source
        
        Public Overridable Sub GetApplicationID()

            ' The selection is read from the posted request for this selector, so a value set on
            ' the client by the popup is what gets saved.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicationID), EducationTable.ApplicationID)
        End Sub

        
        ' Retrieve data from AttendedFrom and populate Data Source
        
        Public Overridable Sub GetAttendedFrom()

            Me.DataSource.Parse(Me.AttendedFrom.Text, EducationTable.AttendedFrom)
        End Sub

        
        ' Retrieve data from AttendedTo and populate Data Source
        
        Public Overridable Sub GetAttendedTo()

            Me.DataSource.Parse(Me.AttendedTo.Text, EducationTable.AttendedTo)
        End Sub

        
        ' Retrieve data from CreditHoursCompleted and populate Data Source
        
        Public Overridable Sub GetCreditHoursCompleted()

            Me.DataSource.Parse(Me.CreditHoursCompleted.Text, EducationTable.CreditHoursCompleted)
        End Sub

        
        ' Retrieve data from Graduate and populate Data Source
        
        Public Overridable Sub GetGraduate()

            Me.DataSource.Parse(Me.Graduate.Text, EducationTable.Graduate)
        End Sub

        
        ' Retrieve data from Major and populate Data Source
        
        Public Overridable Sub GetMajor()

            Me.DataSource.Parse(Me.Major.Text, EducationTable.Major)
        End Sub

        
        ' Retrieve data from Minor and populate Data Source
        
        Public Overridable Sub GetMinor()

            Me.DataSource.Parse(Me.Minor.Text, EducationTable.Minor)
        End Sub

        
        ' Retrieve data from SchoolLocation and populate Data Source
        
        Public Overridable Sub GetSchoolLocation()

            Me.DataSource.Parse(Me.SchoolLocation.Text, EducationTable.SchoolLocation)
        End Sub

        
        ' Retrieve data from SchoolName and populate Data Source
        
        Public Overridable Sub GetSchoolName()

            Me.DataSource.Parse(Me.SchoolName.Text, EducationTable.SchoolName)
        End Sub

        
        ' Create a where clause for the primary key.
        
        Public Overridable Function CreateWhereClause() As WhereClause

            Dim wcis As Boolean = False
            ' The table's inner filter is cleared so a filter left by an earlier query does not
            ' narrow this key lookup.
            EducationTable.Instance.InnerFilter = Nothing

            ' We initialize the WhereClause.
            Dim wc As WhereClause = new WhereClause()

            ' Find the query string parameter "Education" in the url.
                Dim paramValue As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Education"))
                ' A missing or empty Education parameter stops the page with the resource message,
                ' with {URL} replaced by the parameter name.
                If paramValue Is Nothing OrElse paramValue.Trim = "" Then
                    ' If the query string parameter was unspecified/empty, throw an [invalid url] exception.
                   Throw New Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Education"))
                End If

                ' The decrypted key is also kept in session under a fixed name.
                HttpContext.Current.Session("QueryString in Edit-Education") = paramValue

            ' Incoming Parameter could be a single value or it can be XMLKey
            If KeyValue.IsXmlKey(paramValue) Then
               Dim key As KeyValue = KeyValue.XmlToKey(paramValue)

               wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValueString(EducationTable.ID0))
            Else
               ' No PrimaryKey - may be single field primary key on table
               wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, paramValue)
            End If

            Return wc

        End Function

        
        Public Overridable Function CreateWhereClause(ByVal searchText As string, ByVal fromSearchControl As string, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = new WhereClause()
        
            Dim wcis As Boolean = False

        Dim appRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
        
            Return wc

        End Function


        'Implements formatting for autotype ahead display text.  The stripHTML version of
        'the function is called if the text-only display option is selected
        
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer _
                        , ByVal AutoTypeAheadDisplayFoundText As string, ByVal autoTypeAheadSearch As String _
                        , ByVal AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, _
                                     autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
        End Function


        'Implements formatting for autotype ahead display text.  The stripHTML version of
        'the function is called if the text-only display option is selected
        
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String _
                      , ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As string _
                      , ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
                      ByVal resultList As ArrayList, ByVal stripHTML as Boolean) As Boolean

            ' If stripHTML is true then this is executed to convert values to text for display
            If stripHTML
               prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
               resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Both strings are upper-cased with the current culture so the search ignores case;
            ' the index is -1 when the prefix is not found.
            Dim index As Integer = resultItem.toUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.toUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim foundIndex As Integer
            Dim currentResult As String = ""
            Dim matchFound as Boolean = False
            Dim typeAheadDone as Boolean = false

            ' Default TypeAhead searching is to find words that start with search string
            ' These checks determine if there is any match because of 2nd word or later in string first
            ' In which case substring indexes need to change to start with matched word
            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") _
                  And Not index = 0

               ' Create a pattern from the word separators followed by the search string
               Dim regx As New Text.RegularExpressions.Regex(autoTypeAheadWordSeparators & Text.RegularExpressions.Regex.Escape(prefixText), _
                                  System.Text.RegularExpressions.RegexOptions.IgnoreCase)
               If regx.IsMatch(resultitem) Then 'Match Found - reassign the index value to start of match
                  index = regx.Match(resultItem).Index
                  matchFound = true
               End If
               ' If the character at the index is not a space, look for a match
               ' preceded by non-space characters
               If index >= 0 AndAlso resultItem.Chars(index).toString <> " " Then
                  Dim regx1 As New Text.RegularExpressions.Regex("\S*" & autoTypeAheadWordSeparators & _
                                     Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If regx1.IsMatch(resultItem) Then 'Match Found - reassign the index value to start of match
                     index = regx1.Match(resultItem).Index
                     matchFound = true
                  End If
               End If
            End If

            ' A suggestion is built only when the text matched at the start, matched at a later
            ' word, or the search mode allows matches anywhere.
            If index = 0 or matchFound or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch) _
                           .Equals("anywhereinstring")

               If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")
                  ' Set Match for first non space char before matched foundindex
                  Dim regx1 As New Text.RegularExpressions.Regex("\S*" & Text.RegularExpressions.Regex.Escape(prefixText), _
                                     System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") _
                     AndAlso regx1.IsMatch(resultItem) Then 'Match Found - reassign the index value to start of match
                     index = regx1.Match(resultItem).Index
                     matchFound = true
                  End If

                  ' Use the original index (found above) to figure out the length of this substring
                  ' Case 1 : If text length from this point <= columnLength then use this index from beginning
                  ' Case 2 : If text length from this point  > columnLength then find the substring with
                  '          whole words till and if (string > columnLength) whole word is > columnLength 
                  '          don't include matched text
                  If Len(resultItem) - index <= columnLength
                     If index = 0
                        currentResult = resultItem
                     Else
                        currentResult = resultItem.Substring(index)
                     End If
                  Else
                     currentResult = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem _
                               , index, index + columnLength, StringUtils.Direction.Forward)
                  End If
               ElseIf StringUtils.InvariantLCase(autoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")
                  ' Determine the number of chars appear on either side of matched text
                  Dim ctrlLeftRight As Integer = CType(columnLength / 2, Integer)
                  ' if string itself is lt columnlength then display it completely
                  If Len(resultItem) <= columnLength 
                     currentResult = resultItem
                  ' If found index of full string is < search string length  or < available space on right side
                  ElseIf index + len(prefixText) >= Len(resultItem) - 1 OrElse _
                         Len(resultItem) - index < ctrlLeftRight
                     ' => Assign whole words from existing index till end of string which is < total chars 
                     ' If first word itself is > total length then this comes to be a substring with the first word
                     currentResult = StringUtils.GetSubstringWithWholeWords(resultItem, _
                                Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                  Else
                     ' If there is enough free space on right displaying for matched text to left then
                     ' Case 1 : If Index of text <= Control  - then Display from beginning till whole words for
                     '          columnLength
                     If index <= ctrlLeftRight
                        currentResult = StringUtils.GetSubstringWithWholeWords(resultItem, 0 _
                                  , columnLength, StringUtils.Direction.Forward)
                     ' Case 2: Find chars till included left size ctrlLeftRight till whole words
                     Else
                        currentResult = StringUtils.GetSubstringWithWholeWords(resultItem, _
                                  index - ctrlLeftRight, index - ctrlLeftRight + columnLength _
                                   , StringUtils.Direction.Both)
                     End If
                  End If
               ElseIf StringUtils.InvariantLCase(autoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")
                  ' Find the space at the end of a word starting with the first char after the end of the
                  ' matched text, then cut the result so that it ends there
                  Dim regx2 As New Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                  Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                  If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                  If regx2.IsMatch(resultItem, endOfMatch) 'Match Found from the end of the matched text
                      index = regx2.Match( _
                               resultItem, endOfMatch).Index
                  Else  ' Assign length of string as index IF no further space found
                     index = resultItem.Length
                  End If

                  ' Reset index IF it is > resultItem total Length
                  If index > Len(resultItem)  Then
                     index = Len(resultItem)
                  End If


                  ' Check length of string relative to column i.e. (index - 0)
                  If index <= columnLength
                     ' If length of substring <= columnLength  substring from beginning to index 
                     ' Eg : index = 10 columnLength =20 "substring(resultItem, 0, 10)"
                     currentResult = resultItem.Substring(0, index)
                  Else
                     ' If length of substring  > columnLength  substring from index-columnLength to index 
                     ' Eg : index = 25 columnLength =20 "substring(resultItem, 5, 25)"
                     currentResult = StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, _
                               index, StringUtils.Direction.Backward)
                  End If
               End If
               foundIndex = currentResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)

               'Return if the search string is not in the result
               If  foundIndex < 0
                  Return false
               End If

               'Trim multiline results because the GetSubstring may return parts of other fields,
               'and if there are multiple paragraphs, parts (or all) of them will be displayed
               Dim regx3 as new Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
               Dim atFirstNewline As Integer = -1

               ' Find the 1st newline after the search string found index
               If regx3.IsMatch(currentResult, foundIndex)
                  atFirstNewline = regx3.Match(currentResult, foundIndex).Index
               End If

               ' If there are newlines perform trimming from the front of the string
               '   atFirstNewline > -1 indicates that newlines were found
               '   newlines control the cut direction
               If atFirstNewline > -1
                  currentResult = currentResult.Substring(0, atFirstNewline)
               End If

               ' RightToLeft makes the search start at the match and go backwards, finding the
               ' nearest newline before it.
               Dim regx4 as new Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase _
                              Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
               Dim atLastNewline As Integer = -1

               ' Find the 1st newline before the search string found index to cut 
               If regx4.IsMatch(currentResult, foundIndex)
                  atLastNewline = regx4.Match(currentResult, foundIndex).Index
               End If

               ' If there are newlines, perform trimming from the back of the string
               '   newlines control the cut direction
               If atLastNewline > -1
                  ' The match length is skipped so both one-character and two-character line
                  ' breaks are removed from the front.
                  currentResult = currentResult.Substring(atLastNewline + regx4.Match(currentResult, foundIndex).Length)
               End If

               ' Add result into the list
               If Not String.IsNullOrEmpty(currentResult) AndAlso Not resultList.Contains(currentResult)
                  resultList.Add(currentResult)
                  typeAheadDone = true
               End If
            End If
            Return typeAheadDone
        End Function

        

        
        Public Overridable Sub Validate()
        
        End Sub

        
        Public Overridable Sub Delete()

            ' An unsaved record has nothing to delete in the database.
            If (Me.IsNewRecord) Then
                Return
            End If


            ' Setup the Primary key using the string value from the viewstate.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseEducationTable.DeleteRecord(pk)

        End Sub

#End Region

#Region "Event Handlers"

        
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Try
                ' Loading and binding run inside one transaction; EndTransaction sits in Finally
                ' so the transaction is closed even when loading throws.
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Reloading is skipped when the page reports an error, so the values the user
                ' typed stay in the controls instead of being replaced by stored data.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from the database to update UI values.

                    Me.LoadData()
                    Me.DataBind()
                End If
                
            Catch ex As Exception
                ' Exceptions are not rethrown; the message is shown to the user as a browser alert
                ' and the page still renders.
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
        
        ' ViewState is a .Net mechanism to store data in the Http page.
        ' The data gets persisted across page calls (in the aspx page) in Http
        ' When this happens, the data needs to be converted into a string format.
        ' The LoadViewState and the SaveViewState methods are overriden to handle
        ' the conversion of other data types to and from
        ' the String data type for Http transmission.
        
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
        
            ' IsNewRecord is kept in ViewState as "True" or "False" and parsed back here; a
            ' missing entry leaves the current value.
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        
        
        
        Protected Overrides Function SaveViewState() As Object
            ' These entries must be written before the base call so they are part of the state it
            ' returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        
        Protected Overridable Sub ApplicationID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub
        
        Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        
        End Sub




#End Region

#Region "Helper Functions"

        
        Public Overridable Overloads Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property

        ' Uniquely identifies the record targeted in the page.
        ' will be a XmlKey
        
        Public Property RecordUniqueId() As String
            Get
                ' The key lives in ViewState, so it survives postbacks of this page but not a new
                ' request.
                Return CType(ViewState("BaseEducationRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseEducationRecordControl_Rec") = value
            End Set
        End Property

        Public Shadows Property DataSource() As EducationRecord
            Get
                ' This hides the base DataSource with the education record type; the value is
                ' stored in the base field, so both views share one record.
                Return CType(Me._DataSource,EducationRecord)
            End Get
            Set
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

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property

        ''' <summary>
        ''' Setting the record count also recomputes the page count from the current page size.
        ''' </summary>
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    ' Example: 45 records with a page size of 20 gives 3 pages; with no page size
                    ' set, TotalPages is left unchanged, so PageSize must be set first.
                    Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
                End If
                Me._TotalRecords = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

#End Region

#Region "Control Helper Functions"

        
    
        Public ReadOnly Property ApplicationID() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                ' Each access searches the control tree by ID; the ID must match the markup, and a
                ' missing control gives Nothing.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationID"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property
        
        Public ReadOnly Property ApplicationIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property AttendedFrom() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFrom"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property AttendedFromLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property AttendedTo() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedTo"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property AttendedToLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property CreditHoursCompleted() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property CreditHoursCompletedLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Graduate() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Graduate"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property GraduateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GraduateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Major() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Major"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property MajorLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MajorLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Minor() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Minor"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property MinorLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "MinorLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property SchoolLocation() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocation"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property SchoolLocationLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property SchoolName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        
        Public ReadOnly Property SchoolNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property




#End Region  

#Region "Convenience methods to provide easy access to common UI fields in code"


        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
               'do nothing - return what was passed - security 
            End Try

            ' Record errors are ignored so a URL without {} tags still resolves, but a URL with
            ' tags and no record raises an error instead of being left unresolved.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
               ' this means there are unresolved tags
               Throw new Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
               'do nothing - return what was passed - security 
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
               ' this means there are unresolved tags
               Throw new Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            if includeSession
               return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
               return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End Function

        
        ' Return the associated record.
        Public Overridable Function GetRecord() As EducationRecord
            ' The bound record is used first, then the key kept in ViewState; with neither, an
            ' exception is thrown.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseEducationTable.GetRecord(RecordUniqueId, True)
            End If

            Throw New Exception(Me.Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The page is assumed to be a BaseApplicationPage; any other page type makes this
                ' cast fail.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

  
End Namespace
