' Binds one education record to a web form and back again. LoadData picks the record: first the
' key kept in RecordUniqueId, then the encrypted Education query-string key turned into a where
' clause by CreateWhereClause, and otherwise a new blank record. DataBind copies each field into
' its text box or into the application selector through the Set methods, and SaveData parses the
' controls back into the record through GetUIData before saving. The shared DataSource,
' RecordUniqueId and IsNewRecord decide whether a save inserts or updates and what Delete removes,
' and IsNewRecord and CheckSum are carried across postbacks in view state. PreRender reloads and
' rebinds inside a database transaction after a refresh, a save or a reset, while
' FormatSuggestions and the EvaluateFormula overloads serve type-ahead lists and formulas.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Add_Education

Public Class BaseEducationRecordControl
        Inherits BaseApplicationRecordControl

#Region "Section 1: Public Event Handlers and their associated methods."

        ''' <summary>
        ''' Public delegate bound to this control's EvaluateFormula overload whose signature matches
        ''' BaseClasses' EvaluateFormulaDelegate, so data-source code that only accepts that
        ''' delegate can evaluate formulas in the context of this control and its DataSource.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        ' The Control's constructor.
        Public Sub New()
            MyBase.New()
        End Sub

        ' Setup the event handling functions
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
            ' any design-time initialization will happen here on every load of the enclosing page/control

        End Sub

        ' Read data from database. Called after Control_Init, and before PreRender
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' Wires each input's change event to its overridable handler on every load. All the
        ' handlers in this class are empty, so a subclass overrides them to react when a value
        ' changed on postback.
        AddHandler Me.ApplicationID.SelectedIndexChanged, AddressOf Me.ApplicationID_SelectedIndexChanged
        AddHandler Me.AttendedFrom.TextChanged, AddressOf Me.AttendedFrom_TextChanged
        AddHandler Me.AttendedTo.TextChanged, AddressOf Me.AttendedTo_TextChanged
        AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf Me.CreditHoursCompleted_TextChanged
        AddHandler Me.Graduate.TextChanged, AddressOf Me.Graduate_TextChanged
        AddHandler Me.Major.TextChanged, AddressOf Me.Major_TextChanged
        AddHandler Me.Minor.TextChanged, AddressOf Me.Minor_TextChanged
        AddHandler Me.SchoolLocation.TextChanged, AddressOf Me.SchoolLocation_TextChanged
        AddHandler Me.SchoolName.TextChanged, AddressOf Me.SchoolName_TextChanged
        End Sub

        ''' <summary>
        ''' Chooses the record to show, in a fixed priority: a key already kept in RecordUniqueId,
        ''' then the primary key from the query string, then a new empty record. When the query runs
        ''' but finds no row, DataSource is left as it was and only the where clause's RunQuery flag
        ''' is cleared.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the DB in to the DataSource
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' A key kept in view state by an earlier DataBind wins over the query string, so
                ' every postback keeps editing the same record even if the URL changes.
                Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If


            ' CreateWhereClause returns Nothing when the Education query parameter is absent or
            ' decrypts to blank text, which sends control to the blank-record branch below.
            Dim whereClause As WhereClause = Me.CreateWhereClause()
            Dim recs() As EducationRecord

            ' With no query to run, a new unsaved EducationRecord is bound, so DataBind shows
            ' column defaults and a later Save inserts a row instead of updating one.
            If whereClause Is Nothing OrElse Not whereClause.RunQuery Then
                ' Initialize an empty record
                Me.DataSource = New EducationRecord()
                Return
            End If

            ' Retrieve the record from the database.
            recs = BaseEducationTable.GetRecords(whereClause, Nothing, 0, 2)
            ' An empty result keeps the previous DataSource, which may be Nothing on a first load;
            ' DataBind then returns early without touching the controls.
            If (recs.Length = 0) Then
                whereClause.RunQuery = False
                Return
            End If

            ' The first row found is passed through BaseRecord.Copy and cast back to
            ' EducationRecord before it becomes the bound record.
            Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recs(0), False), EducationRecord)
        End Sub

        ' Public override of DataBind function
        Public Overrides Sub DataBind()
            ' DataBind to both the UI and the details table.
            MyBase.DataBind()
            ' Session copies of control values are dropped on each bind; in this class the
            ' override only calls the base implementation.
            ClearControlsFromSession()
            ' With no DataSource the controls keep whatever they held, and IsNewRecord and
            ' RecordUniqueId are left unchanged.
            If DataSource Is Nothing Then
                Return
            End If
            ' Each value setter is followed by its label setter; every label setter in this class
            ' is an empty hook for subclasses.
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

            ' Set the IsNewRecord property which causes the DataSource to be Inserted instead of
            ' Updated when the Save() method is called.
            Me.IsNewRecord = True
            ' IsCreated tells an existing row from a blank record. For an existing row the key is
            ' stored as XML text in RecordUniqueId, so the next LoadData reads the same row and
            ' Delete knows which row to remove.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Not Me.DataSource.GetID Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

        End Sub

        ' Set the UI to the data values.
        Public Overridable Sub SetApplicationID()
            ' The key to show comes from the stored ApplicationID of an existing record, or else
            ' from the ApplicationID URL parameter evaluated as a formula, so a new education
            ' entry can arrive with its application already chosen.
            Dim skey As String = Nothing

            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated Then
            skey = (Me.DataSource.ApplicationID).ToString
        Else
            ' Initialize from query string parameter.
            skey = Me.EvaluateFormula("URL(""ApplicationID"")")
        End If


            ' With no key the selector is reset to the localized placeholder item, and the parent
            ' lookup further down is skipped because skey is empty.
            If (skey Is Nothing OrElse skey = "") Then
                ' We use _PLEASE_SELECT_ as the value, so that is someone uses "please select" 
                ' as a real value by mistake, the validator will flag it.
                MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))

            End If


            Me.ApplicationID.SetFieldMaxLength(50)

            ' Set the Display Field
            Dim addedItems As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
            Dim evaluator As FormulaEvaluator = New FormulaEvaluator
            ' The parent application is looked up only when the key matches neither an item value
            ' nor an item display text already in the selector. The AndAlso chain stops at the
            ' first helper that reports a match, so at most one of them selects the item.
            If Not skey Is Nothing AndAlso skey.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.ApplicationID, skey) _
                AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicationID, skey) Then
                ' Get The Parent Record
                Dim parentWhereClause As CompoundFilter = New CompoundFilter()
                Dim whereClause As WhereClause = New WhereClause()
                ' Builds an equality filter on the applications table's ID0 column against the
                ' key, wraps it in a compound filter and ANDs that into an otherwise empty where
                ' clause.
                parentWhereClause.AddFilter(New ColumnValueFilter(BaseApplicationsTable.ID0, skey, BaseFilter.ComparisonOperator.EqualsTo, False))
                whereClause.AddFilter(parentWhereClause, CompoundFilter.CompoundingOperators.And_Operator)
                Dim options As OrderBy = New OrderBy(False, False)
                Try
                    ' At most one application is fetched. Any exception raised during the lookup
                    ' ends in the empty Catch, which leaves the selector as it was before the
                    ' lookup.
                    Dim joinedRecords() As ApplicationsRecord = BaseApplicationsTable.GetRecords(whereClause, options, 0, 1)
                    Dim masterRecord As ApplicationsRecord = Nothing
                    Dim addedItem As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                    If (Not joinedRecords Is Nothing AndAlso joinedRecords.Length = 1) Then
                        masterRecord = joinedRecords(0)
                        Dim recKey As String = Nothing
                        Dim recFK As String = Nothing
                        If masterRecord.ID0Specified Then
                            recKey = masterRecord.ID0.ToString
                            ' Display text for the item is chosen in steps: the GetDFKA text when
                            ' the foreign key is expandable and set to display-as, else the
                            ' formatted ID0 when that text is empty or the key is not expandable,
                            ' else the raw key. For example, an application with ID 7 and no
                            ' display text shows as "7".
                            Dim expandableFK As Boolean = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
                            If expandableFK AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
                                recFK = BaseEducationTable.GetDFKA(masterRecord, BaseEducationTable.ApplicationID)
                            End If
                            If Not expandableFK _
                                Or String.IsNullOrEmpty(recFK) Then
                                recFK = masterRecord.Format(BaseApplicationsTable.ID0)
                            End If
                            If recFK Is Nothing OrElse recFK.Trim = "" Then
                                recFK = recKey
                            End If
                            ' The selector is reset to a single item whose text is the chosen
                            ' display text and whose value is the application key.
                            MiscUtils.ResetSelectedItem(Me.ApplicationID, New ListItem(recFK, recKey))
                        End If
                    End If
                Catch
                End Try
            End If
            ' The quick-selector page URL is passed through this control's and the page's
            ' ModifyRedirectUrl. The page then encrypts each popup parameter: the target client
            ' ID, a LastName, FirstName display formula, ID as index field, the placeholder value
            ' and text, single selection and popup style.
            Dim popupUrl As String = Me.ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx", "", True)
            popupUrl = Me.Page.ModifyRedirectUrl(popupUrl, "", True)
            popupUrl &= "?Target=" & Me.ApplicationID.ClientID & "&Formula=" & Me.Page.Encrypt("= LastName + "", "" + FirstName", True) & "&IndexField=" & Me.Page.Encrypt("ID", True) & "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)
            ' Clicking the selector opens the popup through client-side initializePopupPage,
            ' passing the AutoPostBack flag as lowercase true or false; the trailing return false
            ' stops the browser's default click action.
            Me.ApplicationID.Attributes("onClick") = "initializePopupPage(this, '" & popupUrl & "', " & Convert.ToString(Me.ApplicationID.AutoPostBack).ToLower & ", event); return false;"

        End Sub ' SetApplicationID

        Public Overridable Sub SetAttendedFrom()
            ' Adds a client-side DateFormat call on keyup that receives the current culture's
            ' short date pattern lower-cased and with single quotes removed so it fits inside the
            ' single-quoted script argument; a pattern M/d/yyyy is sent as m/d/yyyy.
            Me.AttendedFrom.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            ' A stored value is shown through the record's column format. Otherwise the column
            ' default is formatted, so a new record shows its defaults instead of blank boxes.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AttendedFromSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
                Me.AttendedFrom.Text = formattedValue
            Else
                Me.AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.AttendedFrom.TextChanged, AddressOf Me.AttendedFrom_TextChanged
        End Sub ' SetAttendedFrom

        Public Overridable Sub SetAttendedTo()
            ' Same keyup date helper as AttendedFrom, so both date boxes follow the same culture
            ' pattern while typing.
            Me.AttendedTo.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            ' The end date follows the same rule as the start date: a stored value, else the
            ' formatted column default.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.AttendedToSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedTo)
                Me.AttendedTo.Text = formattedValue
            Else
                Me.AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.AttendedTo.TextChanged, AddressOf Me.AttendedTo_TextChanged
        End Sub ' SetAttendedTo

        Public Overridable Sub SetCreditHoursCompleted()
            ' Credit hours follow the same stored-value-or-default rule as the date fields, but
            ' with no client-side typing helper.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
                Me.CreditHoursCompleted.Text = formattedValue
            Else
                Me.CreditHoursCompleted.Text = BaseEducationTable.CreditHoursCompleted.Format(BaseEducationTable.CreditHoursCompleted.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.CreditHoursCompleted.TextChanged, AddressOf Me.CreditHoursCompleted_TextChanged
        End Sub ' SetCreditHoursCompleted

        Public Overridable Sub SetGraduate()
            ' Graduate is bound as text through the column format, with the column default shown
            ' when the record has no value.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.GraduateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Graduate)
                Me.Graduate.Text = formattedValue
            Else
                Me.Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.Graduate.TextChanged, AddressOf Me.Graduate_TextChanged
        End Sub ' SetGraduate

        Public Overridable Sub SetMajor()
            ' Major follows the same stored-value-or-default rule as the other text boxes.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.MajorSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Major)
                Me.Major.Text = formattedValue
            Else
                Me.Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.Major.TextChanged, AddressOf Me.Major_TextChanged
        End Sub ' SetMajor

        Public Overridable Sub SetMinor()
            ' Minor follows the same stored-value-or-default rule as the other text boxes.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.MinorSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Minor)
                Me.Minor.Text = formattedValue
            Else
                Me.Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.Minor.TextChanged, AddressOf Me.Minor_TextChanged
        End Sub ' SetMinor

        Public Overridable Sub SetSchoolLocation()
            ' School location follows the same stored-value-or-default rule as the other text
            ' boxes.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.SchoolLocationSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
                Me.SchoolLocation.Text = formattedValue
            Else
                Me.SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.SchoolLocation.TextChanged, AddressOf Me.SchoolLocation_TextChanged
        End Sub ' SetSchoolLocation

        Public Overridable Sub SetSchoolName()
            ' School name follows the same stored-value-or-default rule as the other text boxes.
            If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.SchoolNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
                Me.SchoolName.Text = formattedValue
            Else
                Me.SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
            End If
            ' Register event handlers
            AddHandler Me.SchoolName.TextChanged, AddressOf Me.SchoolName_TextChanged
        End Sub ' SetSchoolName

        ''' <summary>
        ''' The label setters are empty, so each label keeps the text given in markup unless a
        ''' subclass overrides its setter.
        ''' </summary>
        Public Overridable Sub SetApplicationIDLabel()

        End Sub ' SetApplicationIDLabel

        Public Overridable Sub SetAttendedFromLabel()

        End Sub ' SetAttendedFromLabel

        Public Overridable Sub SetAttendedToLabel()

        End Sub ' SetAttendedToLabel

        Public Overridable Sub SetCreditHoursCompletedLabel()

        End Sub ' SetCreditHoursCompletedLabel

        Public Overridable Sub SetGraduateLabel()

        End Sub ' SetGraduateLabel

        Public Overridable Sub SetMajorLabel()

        End Sub ' SetMajorLabel

        Public Overridable Sub SetMinorLabel()

        End Sub ' SetMinorLabel

        Public Overridable Sub SetSchoolLocationLabel()

        End Sub ' SetSchoolLocationLabel

        Public Overridable Sub SetSchoolNameLabel()

        End Sub ' SetSchoolNameLabel

        ' Reset the control
        Public Overridable Sub ResetControl()

        End Sub ' Reset Control


        ''' <summary>
        ''' Core of the EvaluateFormula overloads. It reuses the given evaluator or creates one,
        ''' refills its variables from the caller's dictionary, and evaluates against the given
        ''' record, or against this control's DataSource when none is given. A Nothing result
        ''' becomes an empty string, so callers never receive Nothing.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' Clearing first keeps variables from an earlier call out of this one when the same
            ' evaluator is passed to several calls.
            e.Variables.Clear()
            Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object))
            If (Not variables Is Nothing) Then
                enumerator = variables.GetEnumerator()
                While (enumerator.MoveNext)
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim val As Object = e.Evaluate(formula)
            ' A formula that yields Nothing returns an empty string, so callers can concatenate
            ' the result without a null check.
            If (val Is Nothing) Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula has no Format( call of its own, so a
                ' value is not formatted twice. For example, formula "= AttendedFrom" with format
                ' "d" is formatted here, while a formula that already calls Format( is returned
                ' exactly as evaluated.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If
            Return val.ToString
        End Function

        ''' <summary>
        ''' Each shorter overload fills its missing arguments with Nothing, and includeDS with True
        ''' where it is not given, before forwarding to the six-argument version.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
        ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' This overload passes no format but lets the caller supply a reusable evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), _
        e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Empty hook that PreRender calls before it decides whether to reload and rebind.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub ' RegisterPostback

        ' Save data from the UI to the DB record referred by DataSource
        Public Overridable Sub SaveData()
            ' Read Data into the DataSource
            LoadData()
            ' Order matters: LoadData has just put the database record, or a blank one, in
            ' DataSource, so GetUIData overwrites only the fields this form shows. Validate is an
            ' empty hook here; if an override throws, nothing is parsed or saved. Save runs only
            ' when a value changed, so an unchanged form writes nothing.
            Validate()
            ' Load the Data from the UI into the DataSource
            GetUIData()
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If
            ' Both flags are set even when nothing was saved, so PreRender reloads and rebinds the
            ' control from the database on this request.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ' Set the DataSource from the UI
        Public Overridable Sub GetUIData()
            ' Reads every control back into DataSource in a fixed order. Each Get method hands the
            ' control's text to the record's Parse with the matching column, so the record holds
            ' column-typed values rather than raw text.
            GetApplicationID()
            GetAttendedFrom()
            GetAttendedTo()
            GetCreditHoursCompleted()
            GetGraduate()
            GetMajor()
            GetMinor()
            GetSchoolLocation()
            GetSchoolName()
        End Sub ' GetUIData

        Public Overridable Sub GetApplicationID()
                ' The selector's value is taken through MiscUtils.GetValueSelectedPageRequest
                ' rather than from its Text, then parsed as the ApplicationID column.
                Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicationID), BaseEducationTable.ApplicationID)
        End Sub ' GetApplicationID

        Public Overridable Sub GetAttendedFrom()
                ' The typed date text is parsed by the AttendedFrom column; the client-side
                ' DateFormat helper only shapes the text while it is typed.
                Me.DataSource.Parse(Me.AttendedFrom.Text, BaseEducationTable.AttendedFrom)
        End Sub ' GetAttendedFrom

        Public Overridable Sub GetAttendedTo()
                Me.DataSource.Parse(Me.AttendedTo.Text, BaseEducationTable.AttendedTo)
        End Sub ' GetAttendedTo

        Public Overridable Sub GetCreditHoursCompleted()
                Me.DataSource.Parse(Me.CreditHoursCompleted.Text, BaseEducationTable.CreditHoursCompleted)
        End Sub ' GetCreditHoursCompleted

        Public Overridable Sub GetGraduate()
                Me.DataSource.Parse(Me.Graduate.Text, BaseEducationTable.Graduate)
        End Sub ' GetGraduate

        Public Overridable Sub GetMajor()
                Me.DataSource.Parse(Me.Major.Text, BaseEducationTable.Major)
        End Sub ' GetMajor

        Public Overridable Sub GetMinor()
                Me.DataSource.Parse(Me.Minor.Text, BaseEducationTable.Minor)
        End Sub ' GetMinor

        Public Overridable Sub GetSchoolLocation()
                Me.DataSource.Parse(Me.SchoolLocation.Text, BaseEducationTable.SchoolLocation)
        End Sub ' GetSchoolLocation

        Public Overridable Sub GetSchoolName()
                Me.DataSource.Parse(Me.SchoolName.Text, BaseEducationTable.SchoolName)
        End Sub ' GetSchoolName


        ' Create a where clause for the primary key for this table.  This is used 
        ' by LoadData() to retrieve the record from the database.
        Public Overridable Function CreateWhereClause() As WhereClause
            ' This CreateWhereClause is used for loading a record.
            Dim nullFilter As Boolean = False
            ' Clears the shared table instance's InnerFilter before building, so a filter left on
            ' that shared instance does not narrow this single-record load.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause
            ' The key arrives encrypted in the Education query parameter. Blank text before or
            ' after decrypting yields Nothing, and LoadData then binds a blank record.
            Dim qs As String = Page.Request.QueryString("Education")
            If ((qs Is Nothing) OrElse qs.Trim() = "") Then
                Return Nothing
            End If
            qs = Me.Page.Decrypt(qs)
            If ((qs Is Nothing) OrElse qs.Trim() = "") Then
                Return Nothing
            End If
            ' The decrypted key is also kept in session under a name specific to the Add-Education
            ' page.
            HttpContext.Current.Session("QueryString in Add-Education") = qs
            ' The key may be an XML KeyValue, the same form that DataBind writes with ToXmlString,
            ' or a bare ID. Either way the result is a single ID0 equality filter.
            If (KeyValue.IsXmlKey(qs)) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(qs)
                wc.iAND(BaseEducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseEducationTable.ID0))
            Else
                wc.iAND(BaseEducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qs)
            End If
            Return wc
        End Function

        ''' <summary>
        ''' Search-based overload: it clears the InnerFilter the same way and returns a where clause
        ''' with no filters added.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            ' Create a where clause for each of the search columns for this table.
            ' Used by LoadData() to retrieve the record from the database.
            EducationTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause
            Dim nullFilter As Boolean = False

            Dim AppRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            Return wc
        End Function

        ' Fills in the Suggestions List for a SearchBox
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean

            ' Forwards with stripHTML set to False, so markup in the prefix and the item is
            ' compared as it stands.
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            ' Tests whether resultItem matches prefixText under the type-ahead mode, cuts a window
            ' of about columnLength characters around the match according to the display mode,
            ' trims that window at line breaks around the match, and adds it to resultList.
            ' Returns True only when a new item was added.
            If stripHTML Then
                ' Remove HTML and specifically anchor and image tags
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Case-insensitive position of the prefix in the current culture: 0 means the item
            ' starts with it and -1 means no match. For example, "sci" in "Computer Science" gives
            ' 9.
            Dim displayItemStart As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim displayResultItem As String = ""
            Dim regex As System.Text.RegularExpressions.Regex
            Dim secondregex As System.Text.RegularExpressions.Regex
            Dim itemAdded As Boolean = False
            Dim matchSearchValue As Boolean = False

            ' Words-starting mode with no match at position 0: AutoTypeAheadWordSeparators is a
            ' regex fragment placed before the escaped prefix. With separator "-", prefix "stu" in
            ' "Self-Study" first matches "-Stu" at 4; that character is not a space, so the second
            ' pattern "\S*-stu" moves the start back to the word chain at 0.
            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And displayItemStart <> 0 Then
                Dim regexPattern As String = AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)
                regex = New System.Text.RegularExpressions.Regex(regexPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regex.IsMatch(resultItem) Then
                    displayItemStart = regex.Match(resultItem).Index
                    matchSearchValue = True
                End If
                If displayItemStart >= 0 AndAlso resultItem(displayItemStart).ToString <> " " Then
                    Dim regexSecondPattern As String = "\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText)
                    secondregex = New System.Text.RegularExpressions.Regex(regexSecondPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If secondregex.IsMatch(resultItem) Then
                        displayItemStart = secondregex.Match(resultItem).Index
                        matchSearchValue = True
                    End If
                End If
            End If

            ' Continues only if the item starts with the prefix, a word-start match was found, or
            ' the mode is anywhereinstring; any other item returns False without being added.
            If (displayItemStart = 0 Or matchSearchValue) Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' At-beginning display: in anywhere mode the start moves back to the beginning
                    ' of the whitespace-free run that holds the match, so "sci" in "BioScience"
                    ' starts at 0 while in "Computer Science" it stays at 9.
                    Dim anywhereInStringRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If anywhereInStringRegex.IsMatch(resultItem) Then
                            displayItemStart = anywhereInStringRegex.Match(resultItem).Index
                            matchSearchValue = True
                        End If
                    End If
                    ' If the text from the start fits in columnLength, everything from the start
                    ' is shown; otherwise GetSubstringWithWholeWords cuts forward from the start.
                    ' With columnLength 20, "Computer Science" and start 9, 16 - 9 = 7 fits, so
                    ' "Science" is shown.
                    If Len(resultItem) - displayItemStart <= columnLength Then
                        'this is the last part of the string - display all
                        If displayItemStart = 0 Then
                            displayResultItem = resultItem
                        Else
                            displayResultItem = resultItem.Substring(displayItemStart)
                        End If
                    Else
                        'display column length worth of characters starting with the
                        'one that matched
                        displayResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, displayItemStart, (displayItemStart + columnLength), BaseClasses.Utils.StringUtils.Direction.forward)
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    Dim displayColumnStart As Integer
                    ' Half the window, converted by CType with round-half-to-even: columnLength 25
                    ' gives 12 and 27 gives 14.
                    displayColumnStart = CType(columnLength / 2, Integer)
                    ' Middle display picks one of four cases: the whole item when it fits, a
                    ' window counted back from the end when the match is near the end, a window
                    ' from the start when the match is near the start, and otherwise a window
                    ' centred on the match that is trimmed in both directions.
                    If Len(resultItem) <= columnLength Then
                        'display all characters
                        displayResultItem = resultItem
                    ElseIf displayItemStart + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - displayItemStart < displayColumnStart Then
                        'this item is at the end of the matched string - display all from the end
                        displayResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.backward)
                    ElseIf displayItemStart <= displayColumnStart Then
                        'this item is at the beginning of the string
                        displayResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.forward)
                    Else
                        displayResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, displayItemStart - displayColumnStart, displayItemStart - displayColumnStart + columnLength, BaseClasses.Utils.StringUtils.Direction.both)
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Here the window ends at the first whitespace after the end of the match, or at
                    ' the end of the item when there is none.
                    Dim endRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' Finds the end of the match, never less than one past the start; Math.Max
                    ' guards a start of -1. For "Computer Science University", "sci" at 9 ends at
                    ' 12, the first whitespace from 12 is at 16, and 16 is within columnLength 20,
                    ' so "Computer Science" is shown.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(displayItemStart, 0), StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), displayItemStart + 1) Else endOfMatch = displayItemStart + 1
                    If endRegex.IsMatch(resultItem, endOfMatch) Then
                        displayItemStart = endRegex.Match(resultItem, endOfMatch).Index
                    Else
                        displayItemStart = resultItem.Length
                    End If
                    ' Clamps the end to the item length before it is used for Substring.
                    If displayItemStart > Len(resultItem) Then
                        displayItemStart = Len(resultItem)
                    End If
                    ' When the end lies beyond columnLength, the window runs backward from the end
                    ' for columnLength characters with whole-word trimming.
                    If displayItemStart <= columnLength Then
                        'this is start of the string - display all
                        displayResultItem = resultItem.Substring(0, displayItemStart)
                    Else
                        displayResultItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, displayItemStart - columnLength, displayItemStart, BaseClasses.Utils.StringUtils.Direction.backward)
                    End If
                End If

                ' Rejects the item when the cut window no longer holds the prefix, for example
                ' when whole-word trimming dropped it.
                Dim displayResultPrefixStart As Integer = displayResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                If displayResultPrefixStart < 0 Then
                    Return False
                End If
                'possibleCarriageReturn : it should not give a carriage return if that is part of the search string.
                Dim carriageRetRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' Cuts the window at the first line break at or after the prefix. This keeps the
                ' prefix position valid for the backward search below, because only text after it
                ' is removed.
                Dim possibleCarriageReturn As Integer = -1
                If carriageRetRegex.IsMatch(displayResultItem, displayResultPrefixStart) Then
                    possibleCarriageReturn = carriageRetRegex.Match(displayResultItem, displayResultPrefixStart).Index
                End If
                If possibleCarriageReturn > -1 Then
                    displayResultItem = displayResultItem.Substring(0, possibleCarriageReturn)
                End If
                ' A right-to-left search from the prefix position finds the last line break before
                ' it, and everything up to and including that break is dropped. For "Line1\nSci
                ' stuff", a break at 5 leaves "Sci stuff".
                Dim revCarriageRetRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                Dim revPossibleCarriageReturn As Integer = -1
                If revCarriageRetRegex.IsMatch(displayResultItem, displayResultPrefixStart) Then
                    revPossibleCarriageReturn = revCarriageRetRegex.Match(displayResultItem, displayResultPrefixStart).Index
                End If
                If revPossibleCarriageReturn > -1 Then
                    displayResultItem = displayResultItem.Substring(revPossibleCarriageReturn + revCarriageRetRegex.Match(displayResultItem, displayResultPrefixStart).Length)
                End If
                ' Empty windows and windows already in the list are not added, so a duplicate item
                ' returns False.
                If displayResultItem IsNot Nothing AndAlso displayResultItem <> "" AndAlso Not resultList.Contains(displayResultItem) Then
                    resultList.Add(displayResultItem)
                    itemAdded = True
                End If
            End If
            Return itemAdded
        End Function

        ''' <summary>
        ''' Empty hook run by SaveData after LoadData and before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()

        End Sub

        'Delete the DataSource from the database. This method will called by the Control's container.
        Public Overridable Sub Delete()
            ' An unsaved record has no row, so Delete returns without touching the database.
            ' Otherwise the key comes from RecordUniqueId as set by DataBind.
            If Me.IsNewRecord Then
                Return
            End If
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            BaseEducationTable.DeleteRecord(pkValue)
        End Sub

        ' Called automatically by the Page.  At this point, the event handlers and the
        ' data is loaded and the web page is about to be rendered.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            ' Any exception from reloading or binding is shown to the user as a script alert keyed
            ' BUTTON_CLICK_MESSAGE instead of propagating, and the Finally block always ends the
            ' transaction.
            Try

                BaseClasses.Utils.DbUtils.StartTransaction()

                RegisterPostback()
                ' The reload is skipped while the page reports an error, so the user's input and
                ' the message stay visible. It runs after a page refresh, after SaveData set
                ' DataChanged or when ResetData is set.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data - something has changed
                    LoadData()
                    DataBind()
                End If
            Catch ex As System.Exception
                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub ' Control_PreRender

        Protected Overrides Sub SaveControlsToSession()
            ' Session save and clear only call the base implementation in this class.
            MyBase.SaveControlsToSession()

        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Only non-blank values are restored, so a missing entry keeps the current value.
            ' Boolean.Parse accepts the "True" or "False" text that SaveViewState writes.
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Both values are written to ViewState before MyBase.SaveViewState runs, so they are
            ' part of the state it returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = CheckSum
            Return MyBase.SaveViewState()
        End Function

        ' Generated event handlers for button clicks and other events.


        Protected Overridable Sub ApplicationID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' ApplicationID_SelectedIndexChanged

        ''' <summary>
        ''' The text-change handlers are empty; ASP.NET raises them on postback when a box's text
        ''' differs from its earlier value, after the wiring done in Control_Load and the Set
        ''' methods.
        ''' </summary>
        Protected Overridable Sub AttendedFrom_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' AttendedFrom_TextChanged

        Protected Overridable Sub AttendedTo_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' AttendedTo_TextChanged

        Protected Overridable Sub CreditHoursCompleted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' CreditHoursCompleted_TextChanged

        Protected Overridable Sub Graduate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' Graduate_TextChanged

        Protected Overridable Sub Major_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' Major_TextChanged

        Protected Overridable Sub Minor_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' Minor_TextChanged

        Protected Overridable Sub SchoolLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' SchoolLocation_TextChanged

        Protected Overridable Sub SchoolName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub ' SchoolName_TextChanged

#End Region  ' Generated event handlers for button clicks and other events.

#Region "Section 2: Do not modify this section."

#End Region

#Region "Section 3: Public and Protected members."


        ''' <summary>
        ''' Backing field for PreviousUIData, created empty for each control instance.
        ''' </summary>
        Private _PreviousUIData As New System.Collections.Hashtable

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property ' PreviousUIData


        ' Setting record "Rec" keeps the instance of the record in ViewState.
        Public Property RecordUniqueId() As String
            Get
                ' The key is kept in ViewState, so it survives postbacks; it holds the XML key
                ' text written by DataBind.
                Return CType(Me.ViewState("BaseEducationRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEducationRecordControl_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Typed view of the base _DataSource. The CType in the getter throws if the base field
        ''' holds a record of another type.
        ''' </summary>
        Public Shadows Property DataSource() As EducationRecord
            Get
                Return CType(Me._DataSource, EducationRecord)
            End Get
            Set(ByVal value As EducationRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _checkSum As String
        ''' <summary>
        ''' CheckSum is carried across postbacks by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property


        ''' <summary>
        ''' The paging properties shadow the base ones and live only in fields, so they start at
        ''' zero on each request.
        ''' </summary>
        Public Shadows Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Shadows Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Shadows Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property
        Private _PageSize As Integer

        Public Shadows Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' Setting TotalRecords also derives TotalPages when PageSize is positive: 45
                ' records with PageSize 10 give Ceiling(4.5) = 5 pages. With PageSize 0,
                ' TotalPages is left unchanged.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Int32)
                End If
                Me._TotalRecords = value
            End Set
        End Property
        Private _TotalRecords As Integer

        Public Shadows Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        Public ReadOnly Property ApplicationID() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                ' Each control property searches the control tree by ID on every access. The
                ' result is Nothing if no control has the ID, and the CType throws if the control
                ' found is of another type.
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


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            ' Both ModifyRedirectUrl overloads hand the URL to the page's EvaluateExpressions with
            ' this control, so placeholders are resolved against this control's record.
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As EducationRecord = Nothing
            ' Any exception while getting the record leaves rec as Nothing. An error is thrown
            ' only when the URL also contains "{", which marks a placeholder that needs a record.
            Try
                rec = Me.GetRecord()
            Catch vEx As System.Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As EducationRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch vEx As System.Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' includeSession True uses the four-argument overload; False calls the overload that
            ' takes an extra False argument.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

        Public Overridable Function GetRecord() As EducationRecord
            ' When no record is loaded or kept in RecordUniqueId, a blank unsaved record is returned,
            ' so callers never get Nothing.
            If Not Me.DataSource Is Nothing Then
                ' The bound record comes first, so after GetUIData expressions see the parsed form
                ' values rather than what is stored in the database.
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' Reading by RecordUniqueId does not set DataSource, so each call in this state
                ' reads from the database again.
                Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return New EducationRecord()
        End Function

        ' Make the Page property be of the correct type for the application.
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' The page is cast to BaseApplicationPage; hosting this control on any other page
                ' type makes the cast throw.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class ' BaseEducationRecordControl
End Namespace ' JobApplicationSystem.UI.Controls.Add_Education
