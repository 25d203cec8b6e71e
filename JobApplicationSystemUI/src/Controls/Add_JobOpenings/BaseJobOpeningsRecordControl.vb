' Edits one job-opening record in an ASP.NET form. It loads the record by an encrypted
' query-string key or by a kept record id, binds it into two quick-selector lists, an HTML editor
' and two date text boxes, and parses those controls back into the record when saving. On each
' pre-render, inside a database transaction, LoadData and then DataBind run again when the page is
' refreshed or a save has set DataChanged or ResetData. DataBind stores the record's key in
' RecordUniqueId, so later postbacks, Delete and GetRecord can find the record again. SaveData
' follows a fixed order: reload, Validate, GetUIData, a save only on change, then a hand-off to
' the ApplicationsTableControl found on the page. The class also routes formula and URL expression
' evaluation through the current record, and trims type-ahead suggestions around a matched search
' prefix.
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business

Namespace Controls.Add_JobOpenings

''' <summary>
''' Base for the job-opening record panel. The empty overridable methods (label setters, Validate,
''' RegisterPostback) are still called at fixed points in the bind, save and pre-render sequence, so
''' an override runs at that point.
''' </summary>
Public Class BaseJobOpeningsRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' AddressOf binds whichever EvaluateFormula overload matches the delegate's signature.
        ''' This gives data-layer code a callback that evaluates formulas against this control and
        ''' its current record.
        ''' </summary>
        Public EvaluateFormulaDelegate As Global.BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region " Page State"

	''' <summary>
	''' Backing field for CheckSum. It survives postbacks only because SaveViewState writes it into
	''' ViewState and LoadViewState reads it back.
	''' </summary>
	Private _checkSum As String

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Restores the two values written by SaveViewState. Both are stored as strings, and a
        ''' blank or absent entry leaves the current IsNewRecord or CheckSum untouched instead of
        ''' overwriting it with a default.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
                ' Boolean.Parse accepts the "True" or "False" text produced by Boolean.ToString in
                ' SaveViewState.
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        ''' <summary>
        ''' The entries must be placed in ViewState before MyBase.SaveViewState runs, because that
        ''' call captures the ViewState contents. Written afterwards, they would not reach the next
        ''' postback.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Previous Data Related Properties"

'Variable to store the previous UI data in the subclass.
Private _PreviousUIData As New Hashtable

#End Region

        Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' Control_Init

        ''' <summary>
        ''' Handlers added with AddHandler are not kept across requests, so the change handlers for
        ''' the two selectors and the two date boxes are attached on every load.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' To customize, override this method in JobOpeningsRecordControl.

            AddHandler Me.DepartmentID.SelectedIndexChanged, AddressOf DepartmentID_SelectedIndexChanged
            AddHandler Me.JobPosition.SelectedIndexChanged, AddressOf JobPosition_SelectedIndexChanged
            AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
            AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged

        End Sub ' Control_Load

        ''' <summary>
        ''' Picks the record source in priority order: a kept RecordUniqueId first, then the
        ''' query-string where clause from CreateWhereClause, and otherwise a new empty record for
        ''' insert mode.
        ''' </summary>
        Public Overridable Sub LoadData() ' Load the current record from the database.

            ' To customize, override this method in JobOpeningsRecordControl.

            If Not RecordUniqueId Is Nothing AndAlso Not RecordUniqueId.Trim = "" Then
                ' The stored id is the XML key string written by DataBind, so a postback reloads
                ' the same row even without a query string.
                Me.DataSource = Business.JobOpeningsTable.GetRecord(RecordUniqueId, True)
                Return
            End If

            Dim wc As WhereClause = CreateWhereClause()
            ' CreateWhereClause returns Nothing when the JobOpenings query parameter is absent or
            ' decrypts to blank. That case, like a clause flagged not to run, means a new record
            ' is being added.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' Get an empty record.
                Me.DataSource = New JobOpeningsRecord()
                Return
            End If

            ' Load the first record from database.
            Dim recList As Business.JobOpeningsRecord() = Business.JobOpeningsTable.GetRecords(wc, Nothing, 0, 2)

            ' When the key matches no row, RunQuery is switched off and DataSource is left as it
            ' was. If DataSource is still Nothing, DataBind then returns before setting any
            ' control.
            If recList.Length = 0 Then
                wc.RunQuery = False
                Return
            End If

            ' Only the first returned record is bound, cast back to the job-opening record type.
            Me.DataSource = CType(Business.JobOpeningsRecord.Copy(recList(0), False), Business.JobOpeningsRecord)

        End Sub

        ''' <summary>
        ''' Binds the current record into the controls, then derives IsNewRecord and RecordUniqueId
        ''' from it, so it must run after LoadData has set DataSource.
        ''' </summary>
        Public Overrides Sub DataBind()

            ' The DataBind method binds the user interface controls to the values from the database record.

            ' For more information, see documentation on "Binding Data to Web Controls".

            ' To customize, override this method in JobOpeningsRecordControl.

            MyBase.DataBind()

			' Clear previously populated client modifications information from the session.
			Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record there is nothing to bind, and IsNewRecord and RecordUniqueId keep
                ' their earlier values.
                Return
            End If

            ' Call the Set methods for each controls on this panel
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

            ' A record counts as new unless the data layer reports it as already created. Only
            ' created records get a RecordUniqueId, which Delete and LoadData rely on.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                'setting the record unique id
                If Not Me.DataSource.GetID() Is Nothing Then

                    ' ToXmlString gives the text form that KeyValue.XmlToKey in Delete and
                    ' JobOpeningsTable.GetRecord in LoadData read back.
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            ' Reset the web server control if the "reset data" flag is set or if this is a First Access.
            Dim doReset As Boolean = False

            ' The parent table is located by control id anywhere on the page. doReset is never set
            ' to True here, so only a page refresh resets that table.
            Dim parentCtl As ApplicationsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ApplicationsTableControl"), ApplicationsTableControl)
            If doReset OrElse Page.IsPageRefresh Then
                parentCtl.ResetControl()
            End If

            ' Set this control into the page so that the parent table control can read values from it.
            Page.SetControl("ApplicationsTableControl")
        End Sub

        ''' <summary>
        ''' Chooses the department to show: the saved foreign key for a created record, otherwise
        ''' the value from the URL("DepartmentID") formula. It then makes sure that value appears in
        ''' the selector even if the selector's list lacks it.
        ''' </summary>
        Public Overridable Sub SetDepartmentID()

            Dim val As String = Nothing

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                val = Me.DataSource.DepartmentID.ToString()
            Else
                ' For an unsaved record, the formula is evaluated through the single-argument
                ' EvaluateFormula against this control's current DataSource.
                val = Me.EvaluateFormula("URL(""DepartmentID"")")
            End If

            ' A blank value selects the "Please select" entry, whose value is the sentinel
            ' --PLEASE_SELECT--; the same text is passed to the popup as EmptyValue.
            If val Is Nothing OrElse val = "" Then
                MiscUtils.ResetSelectedItem(Me.DepartmentID, New System.Web.UI.WebControls.ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            End If

            Me.DepartmentID.SetFieldMaxLength(50)

            Dim popParams As New Generic.Dictionary(Of String, Object)
            Dim e As New FormulaEvaluator(Nothing)
            'Following call is needed to support QuickSelector control
            If (Not val Is Nothing) AndAlso (val.Trim() <> "") AndAlso (Not MiscUtils.SetSelectedValue(Me.DepartmentID, val)) AndAlso (Not MiscUtils.SetSelectedDisplayText(Me.DepartmentID, val)) Then

                ' Reached only for a non-blank value that matches neither an item value nor an
                ' item display text. The AndAlso chain stops at the first successful match and
                ' tries the value before the text.
                Dim filter As New Global.BaseClasses.Data.CompoundFilter

                Dim whereClause As New Global.BaseClasses.Data.WhereClause

                ' Looks the value up as a Departments ID0 and asks for at most one row.
                filter.AddFilter(New Global.BaseClasses.Data.ColumnValueFilter(Global.JobApplicationSystem.Business.DepartmentsTable.ID0, val))
                whereClause.AddFilter(filter, Global.BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)

                ' Any failure in the lookup is swallowed by the empty Catch, leaving the selector
                ' with whatever selection it already had.
                Try
                    ' Get maximum 1 records, whichever first matches to specified filter.
                    Dim recs As Global.JobApplicationSystem.Business.DepartmentsRecord() = Global.JobApplicationSystem.Business.DepartmentsTable.GetRecords(whereClause, New Global.BaseClasses.Data.OrderBy(False, False), 0, 1)

                    Dim popCriteria As New Generic.Dictionary(Of String, Object)

                    'Following code is needed to include the value in the J4N drop down list if the value is not matching with the filters
                    If (Not recs Is Nothing) AndAlso recs.Length = 1 Then

                        Dim selectedRec As Business.DepartmentsRecord = recs(0)

                        Dim selectedValue As String = Nothing
                        Dim selectedText As String = Nothing

                        If selectedRec.ID0Specified Then

                            selectedValue = selectedRec.ID0.ToString()
                            ' Display text precedence: the display-as value when the key is an
                            ' expandable non-composite foreign key with display-as applied,
                            ' otherwise the department's Name, and if that is blank the raw id.
                            ' For an id 7 whose Name formats empty, the added item has text "7"
                            ' and value "7".
                            Dim bIsExpandableNFK As Boolean = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.JobOpeningsTable.DepartmentID)
                            If (bIsExpandableNFK AndAlso Business.JobOpeningsTable.DepartmentID.IsApplyDisplayAs) Then
                                selectedText = Business.JobOpeningsTable.GetDFKA(selectedRec, Business.JobOpeningsTable.DepartmentID)
                            End If

                            If (Not bIsExpandableNFK) Or String.IsNullOrEmpty(selectedText) Then
                                selectedText = selectedRec.Format(Business.DepartmentsTable.Name)
                            End If

                            If selectedText Is Nothing OrElse selectedText.Trim() = "" Then
                                selectedText = selectedValue
                            End If

                            ' Add the value in the J4N drop down list if the value is not matching with the filters 
                            MiscUtils.ResetSelectedItem(Me.DepartmentID, New System.Web.UI.WebControls.ListItem(selectedText, selectedValue))

                        End If

                    End If
                Catch
                End Try
            End If
            ' The popup address passes through this control's expression evaluation and then the
            ' page's, both with encryption on, before the query string is appended.
            Dim popupUrl As String = Me.ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
            popupUrl = Me.Page.ModifyRedirectUrl(popupUrl, "", True)
			' Builds the client click that opens the Departments quick-selector popup. Each
			' parameter value is encrypted by the page, and Target carries this selector's
			' ClientID so the popup can write back to it. The AutoPostBack flag is lowercased so
			' True becomes the JavaScript literal true, and return false stops the default click
			' action.
			Me.DepartmentID.Attributes("onClick") = "initializePopupPage(this, '" & popupUrl & "?" & "Target" & "=" & Me.DepartmentID.ClientID & "&" & "DFKA" & "=" & Page.Encrypt("Name", True) & "&" & "IndexField" & "=" & Page.Encrypt("ID", True) & "&" & "EmptyValue" & "=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&" & "EmptyDisplayText" & "=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&" & "Mode" & "=" & Page.Encrypt("FieldValueSingleSelection", True) & "&" & "RedirectStyle" & "=" & Page.Encrypt("Popup", True) & "', " & Convert.ToString(Me.DepartmentID.AutoPostBack).ToLower() & ", event); return false;"
        End Sub ' SetDepartmentID

        ''' <summary>
        ''' Formats the stored description when the field is specified. Otherwise it shows the
        ''' column's default value formatted the same way, so new records start with that default.
        ''' </summary>
        Public Overridable Sub SetDescription()

            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.DescriptionSpecified Then

                Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.Description)

                Me.Description.Content = formattedValue

            Else

                Me.Description.Content = Business.JobOpeningsTable.Description.Format(Business.JobOpeningsTable.Description.DefaultValue)

            End If

        End Sub ' SetDescription

        ''' <summary>
        ''' Sets up client-side date entry, then fills the box from the record or from the column
        ''' default, in the same way as SetDescription.
        ''' </summary>
        Public Overridable Sub SetExpirationDate()

            ' The current culture's short date pattern is passed to the DateFormat script. Single
            ' quotes are removed because a quote would end the script's string literal, and the
            ' pattern is lowercased; for example "M/d/yyyy" becomes "m/d/yyyy".
            Me.ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() & "')")
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.ExpirationDateSpecified Then

                Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.ExpirationDate)

                Me.ExpirationDate.Text = formattedValue

            Else

                Me.ExpirationDate.Text = Business.JobOpeningsTable.ExpirationDate.Format(Business.JobOpeningsTable.ExpirationDate.DefaultValue)

            End If
            AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged

        End Sub ' SetExpirationDate

        ''' <summary>
        ''' Same steps as SetDepartmentID for the position selector, but the lookup uses the
        ''' Positions table by ID0, Title0 is the fallback display text, and the Positions
        ''' quick-selector popup is used.
        ''' </summary>
        Public Overridable Sub SetJobPosition()

            Dim val As String = Nothing

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                val = Me.DataSource.JobPosition.ToString()
            Else
                val = Me.EvaluateFormula("URL(""JobPosition"")")
            End If

            If val Is Nothing OrElse val = "" Then
                MiscUtils.ResetSelectedItem(Me.JobPosition, New System.Web.UI.WebControls.ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            End If

            Me.JobPosition.SetFieldMaxLength(50)

            Dim popParams As New Generic.Dictionary(Of String, Object)
            Dim e As New FormulaEvaluator(Nothing)
            'Following call is needed to support QuickSelector control
            If (Not val Is Nothing) AndAlso (val.Trim() <> "") AndAlso (Not MiscUtils.SetSelectedValue(Me.JobPosition, val)) AndAlso (Not MiscUtils.SetSelectedDisplayText(Me.JobPosition, val)) Then

                Dim filter As New Global.BaseClasses.Data.CompoundFilter

                Dim whereClause As New Global.BaseClasses.Data.WhereClause

                filter.AddFilter(New Global.BaseClasses.Data.ColumnValueFilter(Global.JobApplicationSystem.Business.PositionsTable.ID0, val))
                whereClause.AddFilter(filter, Global.BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)

                Try
                    ' Get maximum 1 records, whichever first matches to specified filter.
                    Dim recs As Global.JobApplicationSystem.Business.PositionsRecord() = Global.JobApplicationSystem.Business.PositionsTable.GetRecords(whereClause, New Global.BaseClasses.Data.OrderBy(False, False), 0, 1)

                    Dim popCriteria As New Generic.Dictionary(Of String, Object)

                    'Following code is needed to include the value in the J4N drop down list if the value is not matching with the filters
                    If (Not recs Is Nothing) AndAlso recs.Length = 1 Then

                        Dim selectedRec As Business.PositionsRecord = recs(0)

                        Dim selectedValue As String = Nothing
                        Dim selectedText As String = Nothing

                        If selectedRec.ID0Specified Then

                            selectedValue = selectedRec.ID0.ToString()
                            Dim bIsExpandableNFK As Boolean = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.JobOpeningsTable.JobPosition)
                            If (bIsExpandableNFK AndAlso Business.JobOpeningsTable.JobPosition.IsApplyDisplayAs) Then
                                selectedText = Business.JobOpeningsTable.GetDFKA(selectedRec, Business.JobOpeningsTable.JobPosition)
                            End If

                            If (Not bIsExpandableNFK) Or String.IsNullOrEmpty(selectedText) Then
                                selectedText = selectedRec.Format(Business.PositionsTable.Title0)
                            End If

                            If selectedText Is Nothing OrElse selectedText.Trim() = "" Then
                                selectedText = selectedValue
                            End If

                            ' Add the value in the J4N drop down list if the value is not matching with the filters 
                            MiscUtils.ResetSelectedItem(Me.JobPosition, New System.Web.UI.WebControls.ListItem(selectedText, selectedValue))

                        End If

                    End If
                Catch
                End Try
            End If
            Dim popupUrl As String = Me.ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
            popupUrl = Me.Page.ModifyRedirectUrl(popupUrl, "", True)
			' Differs from the department popup only in the target control and in naming Title as
			' the display field.
			Me.JobPosition.Attributes("onClick") = "initializePopupPage(this, '" & popupUrl & "?" & "Target" & "=" & Me.JobPosition.ClientID & "&" & "DFKA" & "=" & Page.Encrypt("Title", True) & "&" & "IndexField" & "=" & Page.Encrypt("ID", True) & "&" & "EmptyValue" & "=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&" & "EmptyDisplayText" & "=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&" & "Mode" & "=" & Page.Encrypt("FieldValueSingleSelection", True) & "&" & "RedirectStyle" & "=" & Page.Encrypt("Popup", True) & "', " & Convert.ToString(Me.JobPosition.AutoPostBack).ToLower() & ", event); return false;"
        End Sub ' SetJobPosition

        ''' <summary>
        ''' Same pattern as SetExpirationDate for the open date box: the culture-based date entry
        ''' script, then the stored value or the column default.
        ''' </summary>
        Public Overridable Sub SetOpenDate()

            Me.OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() & "')")
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.OpenDateSpecified Then

                Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.OpenDate)

                Me.OpenDate.Text = formattedValue

            Else

                Me.OpenDate.Text = Business.JobOpeningsTable.OpenDate.Format(Business.JobOpeningsTable.OpenDate.DefaultValue)

            End If
            AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged

        End Sub ' SetOpenDate


        ''' <summary>
        ''' Called by DataBind after SetDepartmentID. It is empty here, so the label keeps its
        ''' markup text unless the method is overridden.
        ''' </summary>
        Public Overridable Sub SetDepartmentIDLabel()

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' SetDepartmentIDLabel 

        Public Overridable Sub SetDescriptionLabel()

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' SetDescriptionLabel 

        Public Overridable Sub SetExpirationDateLabel()

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' SetExpirationDateLabel 

        Public Overridable Sub SetJobPositionLabel()

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' SetJobPositionLabel 

        Public Overridable Sub SetOpenDateLabel()

            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub ' SetOpenDateLabel 

		Public Overridable Sub ResetControl()

			'reset your child table controls

            ' To customize, override this method in JobOpeningsRecordControl.

    End Sub
    ''' <summary>
    ''' Central overload that the shorter ones forward to. It reuses a supplied evaluator or makes
    ''' one, replaces the evaluator's variables with the given set, points it at the given record or
    ''' at this control's DataSource, and converts the result to text.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' Passing an evaluator lets several calls share one instance; its variables and data
            ' source are reset on each call below.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Clearing first means a reused evaluator never carries variables over from an earlier
            ' call.
            e.Variables.Clear()

            If variables IsNot Nothing Then
                Dim kvEnum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()

                While kvEnum.MoveNext
                    e.Variables.Add(kvEnum.Current.Key, kvEnum.Current.Value)
                End While
            End If

            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me

            Dim result As Object = e.Evaluate(formula)

            ' A Nothing result comes back as an empty string, which SetDepartmentID and
            ' SetJobPosition treat as no selection.
            If result Is Nothing Then
                Return ""
            End If

            ' The format argument is applied only when the formula does not already call Format(
            ' itself. With format "d" and formula "OpenDate", the result goes through
            ' BaseFormulaUtilsGEN.Format; with a formula starting "Format(OpenDate", the
            ' evaluator's own text is returned.
            If ((Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)) Then
                Return Global.JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            Else
                Return result.ToString()
            End If

        End Function

        ''' <summary>
        ''' The shorter overloads fill the missing arguments with Nothing for record, format,
        ''' variables and evaluator, and with True for includeDS unless the caller passes it.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As Global.BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' Evaluates against the current DataSource with no variables and no format.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

       ''' <summary>
       ''' Called at the start of each pre-render, before any reload.
       ''' </summary>
       Public Overridable Sub RegisterPostback()

            ' To customize, override this method in JobOpeningsRecordControl.

	End Sub

        ''' <summary>
        ''' The order matters. The fresh load gives a record holding the stored values of fields not
        ''' shown on this panel, and validation runs before the controls are parsed into that
        ''' record. The flags set afterwards make the next pre-render reload and rebind.
        ''' </summary>
        Public Overridable Sub SaveData() ' Save the record to the database.
	
            ' To customize, override this method in JobOpeningsRecordControl.


            ' populate the current record from the database.
            ' to ensure we do not modify values not in UI.
            Me.LoadData()

            ' Validates data before save
            Me.Validate()

            ' get data from UI into the Current record
            Me.GetUIData()

            ' An unchanged record is not written, but the flags below are set either way.
            If Me.DataSource.IsAnyValueChanged Then
                ' save the database record if there is a change.
                Me.DataSource.Save()
            End If

            ' These two flags are what Control_PreRender checks before reloading from the database
            ' and rebinding.
            Me.DataChanged = True
            Me.ResetData = True

	' save child tables.
            Dim parentCtl As ApplicationsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ApplicationsTableControl"), ApplicationsTableControl)
	' The parent table, found by id on the page, is saved after this record's own save.
	parentCtl.SaveData()

        End Sub

        ''' <summary>
        ''' Copies every editable control into DataSource. DataSource must already be set, which
        ''' SaveData ensures by calling LoadData first.
        ''' </summary>
        Public Overridable Sub GetUIData() '	Read data from the current panel into the current record.

            'Get the data from page controls into current record.

            ' To customize, override this method in JobOpeningsRecordControl.

			Me.GetDepartmentID()
			Me.GetDescription()
			Me.GetExpirationDate()
			Me.GetJobPosition()
			Me.GetOpenDate()

        End Sub ' GetUIData

        ''' <summary>
        ''' GetValueSelectedPageRequest reads the selector's chosen value, and Parse converts it
        ''' into the DepartmentID column's type on the record.
        ''' </summary>
        Public Overridable Sub GetDepartmentID()

            ' Read value from the user-interface and save the value in the field. 

            Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.DepartmentID), Business.JobOpeningsTable.DepartmentID)

        End Sub ' GetDepartmentID 

        ''' <summary>
        ''' The editor's HTML content is parsed into Description as it stands.
        ''' </summary>
        Public Overridable Sub GetDescription()

            ' Read value from the user-interface and save the value in the field. 

            Me.DataSource.Parse(Me.Description.Content, Business.JobOpeningsTable.Description)

        End Sub ' GetDescription 

        ''' <summary>
        ''' The text typed in the box is parsed as the column's date; GetOpenDate follows the same
        ''' pattern.
        ''' </summary>
        Public Overridable Sub GetExpirationDate()

            ' Read value from the user-interface and save the value in the field. 

            Me.DataSource.Parse(Me.ExpirationDate.Text, Business.JobOpeningsTable.ExpirationDate)

        End Sub ' GetExpirationDate 

        Public Overridable Sub GetJobPosition()

            ' Read value from the user-interface and save the value in the field. 

            Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetValueSelectedPageRequest(Me.JobPosition), Business.JobOpeningsTable.JobPosition)

        End Sub ' GetJobPosition 

        Public Overridable Sub GetOpenDate()

            ' Read value from the user-interface and save the value in the field. 

            Me.DataSource.Parse(Me.OpenDate.Text, Business.JobOpeningsTable.OpenDate)

        End Sub ' GetOpenDate 


        ''' <summary>
        ''' Builds the filter for LoadData from the encrypted JobOpenings query parameter. It
        ''' returns Nothing, meaning no existing record, when that parameter is absent or decrypts
        ''' to blank.
        ''' </summary>
        Public Overridable Overloads Function CreateWhereClause() As WhereClause

            ' Create a where clause for the filters specified in the query for this page.
            ' This function is called by the LoadData method to construct the WHERE clause.

            Dim NewFilterLoaded As Boolean = False
            Dim CurrentFilterRemoved As Boolean = False

            ' To customize, override this method in JobOpeningsRecordControl,
            Business.JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            ' The parameter is read raw and decrypted by the page, and only a non-blank decrypted
            ' value produces a clause.
            Dim encryptedParams As String = Ctype( Me.Page.Request.QueryString("JobOpenings"), String)
            If encryptedParams is Nothing OrElse encryptedParams.Trim() = "" Then
              Return Nothing
            End If

			encryptedParams = Page.Decrypt(encryptedParams)

            If encryptedParams Is Nothing OrElse encryptedParams.Trim() = "" Then
                Return Nothing
            End If

            System.Web.HttpContext.Current.Session("QueryString in Add-JobOpenings") = encryptedParams

            ' The parameter may hold a full XML key or a bare id. An XML key is parsed and only
            ' its ID0 column value is used, while a bare value such as "42" is compared to ID0
            ' directly, so either way the clause is one ID0 equality test.
            If Global.BaseClasses.Data.KeyValue.IsXmlKey(encryptedParams) Then
                Dim encryptedKey As KeyValue = Global.BaseClasses.Data.KeyValue.XmlToKey(encryptedParams)
                wc.iAND(Business.JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, encryptedKey.GetColumnValueString(Business.JobOpeningsTable.ID0))
            Else
                wc.iAND(Business.JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, encryptedParams)
            End If

            Return wc
        End Function

        ''' <summary>
        ''' Search overload: it clears the table's inner filter and returns a where clause with no
        ''' conditions, so none of its search arguments narrow the result.
        ''' </summary>
        Public Overridable Overloads Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause


            ' Create a where clause for the filters specified in the query for this page.
            ' to do the where clause.

            ' This function is called by the LoadData method to construct the WHERE clause.

            Dim CurrentFilterRemoved As Boolean = False
            Dim FromQueryString As Boolean = False
            Dim appRelativeVirtualPath As String

            ' To customize, override this method in JobOpeningsRecordControl,
            Business.JobOpeningsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()

            appRelativeVirtualPath = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)

            Return wc
        End Function

		''' <summary>
		''' Same as the full overload with stripHTML False, so any markup in the text is matched as
		''' written.
		''' </summary>
		Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
		    Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the autoTypeAheadSearch mode. It
        ''' cuts a snippet of about columnLength characters, placed as AutoTypeAheadDisplayFoundText
        ''' says, trims the snippet to the line holding the match, and adds it to resultList if it
        ''' is new. Returns True only when a new entry was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean

            ' add formatting to your desired data field
            ' resultItem contains the data from your specified field
            ' modify the code below to get type-ahead functionality on any field
            ' please refer to documentation for more info.
            Dim suggestion As String = ""
            Dim isMatchFound As Boolean = False
            Dim isSuggestionFound As Boolean = False
		   ' Stripping both strings keeps match positions consistent with the plain text the user
		   ' sees.
		   If (stripHTML) Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' it finds the position of prefixtext in resultItem
            Dim indexOfprefixText As Integer = resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
            ' it finds the match for words that start with prefixtext
            If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfprefixText <> 0 Then
                ' AutoTypeAheadWordSeparators is inserted into the pattern unescaped, so it must
                ' be a valid regex fragment such as a character class. The match index then points
                ' at the separator before the prefix.
                Dim expressionToMatchWholeWords As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                If expressionToMatchWholeWords.IsMatch(resultItem) Then
                    indexOfprefixText = expressionToMatchWholeWords.Match(resultItem).Index
                    isMatchFound = True
                End If
                ' search string should not match white space
                If indexOfprefixText >= 0 AndAlso resultItem(indexOfprefixText).ToString() <> " " Then
                    ' Widening the pattern with \S* moves the index back to the start of the
                    ' non-space run that holds the separator and the prefix.
                    expressionToMatchWholeWords = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If expressionToMatchWholeWords.IsMatch(resultItem) Then
                        indexOfprefixText = expressionToMatchWholeWords.Match(resultItem).Index
                        isMatchFound = True
                    End If
                End If
            End If
            ' Snippet building runs when the prefix starts the item, when a word-start match was
            ' found, or when any position is allowed. Otherwise nothing is added and False is
            ' returned.
            If indexOfprefixText = 0 Or isMatchFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                ' suggestion should display the value which starts with prefixtext
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' In anywhere mode the index moves back to the start of the word containing
                    ' the prefix. For "Senior Java Developer", prefix "java" and columnLength 30,
                    ' the match at 7 leaves 14 characters, which fit, so the snippet is "Java
                    ' Developer".
                    Dim expressionToMatchWholeWordsWithSearchString As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' match is found for the words which contains prefixtext
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If expressionToMatchWholeWordsWithSearchString.IsMatch(resultItem) Then
                            indexOfprefixText = expressionToMatchWholeWordsWithSearchString.Match(resultItem).Index
                            isMatchFound = True
                        End If
                    End If
                    If Len(resultItem) - indexOfprefixText <= columnLength Then
                        If indexOfprefixText = 0 Then
                            suggestion = resultItem
                        Else
                            suggestion = resultItem.Substring(indexOfprefixText)
                        End If
                    Else
                        ' A longer tail is cut forward from the match to roughly columnLength
                        ' characters, keeping whole words.
                        suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfprefixText, indexOfprefixText + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                    ' suggestion should display the value whose whole word starts with prefixtext
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Dividing with / gives a Double, which VB rounds to even when storing it in
                    ' an Integer, so columnLength 25 yields 12 and 15 yields 8.
                    Dim centerOfSearchTextLength As Integer = columnLength / 2
                    ' The window is the whole item if it is short enough. Otherwise it is the
                    ' first columnLength characters when the match is near the start, a window
                    ' starting centerOfSearchTextLength before the match when there is room after
                    ' it, or else the last columnLength characters. With length 100, columnLength
                    ' 20 and the match at 50, the window runs from 40 to 60.
                    If Len(resultItem) <= columnLength Then
                        suggestion = resultItem
                    ElseIf indexOfprefixText + Len(prefixText) < Len(resultItem) - 1 AndAlso (Len(resultItem) - indexOfprefixText) >= centerOfSearchTextLength Then
                        ' it compares the indexOfprefixText position with the length of resultItem and columnlength
                        If indexOfprefixText <= centerOfSearchTextLength Then
                            suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                        Else
                            suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfprefixText - centerOfSearchTextLength, indexOfprefixText - centerOfSearchTextLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                        End If
                    Else
                        suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If

                    ' suggestion should display the value which ends with prefixtext
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' Extends the match index to the next whitespace at or after the match end, so the
                    ' suggestion ends at a word boundary. With "Senior Java Developer", prefix
                    ' "Java" at 7 and columnLength 30, the whitespace at 11 gives "Senior Java".
                    Dim expressionWhitespace As New System.Text.RegularExpressions.Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
                    ' this search is used to get the index of whitespace after the search string index
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfprefixText, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    ' endOfMatch is the position just past the prefix occurrence at or after the
                    ' match index, and is never less than one past that index. When no occurrence
                    ' is found, it is simply one past the index.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfprefixText + 1) Else endOfMatch = indexOfprefixText + 1
                    If expressionWhitespace.IsMatch(resultItem, endOfMatch) Then
                        indexOfprefixText = expressionWhitespace.Match(resultItem, endOfMatch).Index
                    Else
                        ' With no whitespace after the match, the snippet ends at the end of the
                        ' item.
                        indexOfprefixText = resultItem.Length
                    End If
                    If indexOfprefixText > Len(resultItem) Then
                        indexOfprefixText = Len(resultItem)
                    End If
                    ' If the end falls within columnLength, the snippet is the item's start up to
                    ' that end. Otherwise columnLength characters ending there are taken backward
                    ' on whole words.
                    If indexOfprefixText <= columnLength Then
                        suggestion = resultItem.Substring(0, indexOfprefixText)
                    Else
                        suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, indexOfprefixText - columnLength, indexOfprefixText, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If
                End If
                ' The trimmed snippet must still contain the prefix; if word trimming cut the
                ' prefix out, nothing is added.
                Dim subStringindexOfprefixText As Integer = suggestion.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If subStringindexOfprefixText < 0 Then
                    Return False
                End If
                ' end index of substring
                Dim indexOfEndingQuoteChars As Integer = -1
                ' Begining index of substring.
                Dim indexOfStartingQuoteChars As Integer = -1
                ' These steps keep only the line holding the match. For "Line one\nJava dev\nmore"
                ' and prefix "Java" at 9, the newline at 17 cuts the tail to "Line one\nJava dev".
                ' The right-to-left search from 9 then finds the newline at 8 and leaves "Java
                ' dev". CRLF is listed before LF so a Windows line break is removed as a pair.
                Dim expressionNewline As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase)
                If expressionNewline.IsMatch(suggestion, subStringindexOfprefixText) Then
                    indexOfEndingQuoteChars = expressionNewline.Match(suggestion, subStringindexOfprefixText).Index
                End If
                If indexOfEndingQuoteChars > -1 Then
                    suggestion = suggestion.Substring(0, indexOfEndingQuoteChars)
                End If
                ' RightToLeft makes Match search backwards from the start position, so it finds
                ' the nearest line break before the match.
                Dim expressionNewlineRightToLeft As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
                If expressionNewlineRightToLeft.IsMatch(suggestion, subStringindexOfprefixText) Then
                    indexOfStartingQuoteChars = expressionNewlineRightToLeft.Match(suggestion, subStringindexOfprefixText).Index
                End If
                If indexOfStartingQuoteChars > -1 Then
                    ' The second Match call finds the same break again to get its length: one for
                    ' LF, two for CRLF.
                    suggestion = suggestion.Substring(indexOfStartingQuoteChars + expressionNewlineRightToLeft.Match(suggestion, subStringindexOfprefixText).Length)
                End If

                ' A duplicate snippet is not added, and the function then returns False even
                ' though the item matched.
                If Not String.IsNullOrEmpty(suggestion) Then
                    If Not resultList.Contains(suggestion) Then
                        resultList.Add(suggestion)
                        isSuggestionFound = True
                    End If
                End If
            End If

            Return isSuggestionFound

        End Function
	
        ''' <summary>
        ''' Called by SaveData before the controls are read, so an exception thrown here stops the
        ''' save before anything is written.
        ''' </summary>
        Public Overridable Sub Validate()
			
            ' To customize, override this method in JobOpeningsRecordControl.

        End Sub

        ''' <summary>
        ''' Deletes by the key held in RecordUniqueId, in the XML form DataBind wrote. A record that
        ''' was never created in the database has nothing to delete.
        ''' </summary>
        Public Overridable Sub Delete()

            ' Delete the current record from the database

            'To customize, override this method in JobOpeningsRecordControl.

            If Me.IsNewRecord Then
                Return
            End If
            Dim pkValue As KeyValue =  KeyValue.XmlToKey(Me.RecordUniqueId)
            Business.JobOpeningsTable.DeleteRecord(pkValue)

        End Sub

        ''' <summary>
        ''' Reloads and rebinds late in the page cycle, so changes made by SaveData earlier in the
        ''' same postback are displayed.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                ' The transaction spans RegisterPostback, LoadData and DataBind, and is ended in
                ' Finally whether or not those calls fail.
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' A page with an error keeps the user's entered values instead of reloading them
                ' from the database.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    'Re-load the data from database
                    Me.LoadData()
                    Me.DataBind()

                End If

            Catch ex As Exception
                ' Any exception becomes a script alert showing its message rather than an error
                ' page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

#Region "Control Properties"


    Public Overridable Property PreviousUIData() As Hashtable
	    Get
               Return Me._PreviousUIData
            End Get
            Set
                Me._PreviousUIData = value
            End Set
       End Property

       ' Control Properties

           Public Property RecordUniqueId() As String
               Get
                   ' Kept in ViewState under a class-specific key, so the id survives the
                   ' postbacks between DataBind and SaveData or Delete.
                   Return CType(Me.ViewState("BaseJobOpeningsRecordControl_Rec"), String)
               End Get
               Set (ByVal value As String) 
                   Me.ViewState("BaseJobOpeningsRecordControl_Rec") = value
               End Set
           End Property

           ''' <summary>
           ''' Typed view of the base class's _DataSource. CType raises an exception on read if a
           ''' record of an unrelated type is stored there.
           ''' </summary>
           Public Property DataSource() As Business.JobOpeningsRecord
                Get
                    Return CType(Me._DataSource, Business.JobOpeningsRecord)
                End Get
                Set
                    Me._DataSource = value
                End Set
           End Property

	Public Overridable Property CheckSum() As String
	Get
		Return Me._checkSum
	End Get
	Set
		Me._checkSum = value
	End Set
	End Property

	''' <summary>
	''' The paging fields are plain instance values, not ViewState entries, so they start from zero
	''' on each request.
	''' </summary>
	Public Property TotalPages() As Integer
		Get
			Return Me._TotalPages
	        End Get
		Set
			Me._TotalPages = value
	        End Set
	End Property
	
	Public Property PageIndex() As Integer
		Get
			Return Me._PageIndex
	        End Get
		Set 
			Me._PageIndex = value
		End Set
	End Property
	
	Public Property PageSize() As Integer
		Get
			Return Me._PageSize
	        End Get
        	Set
			Me._PageSize = value
	        End Set
	End Property
	
	Public Property TotalRecords() As Integer
		Get
	        	Return Me._TotalRecords
	        End Get
	        Set
			' TotalPages is recomputed only when PageSize is positive, so PageSize must be set
			' first. For example, 45 records with PageSize 10 give Math.Ceiling(4.5) = 5 pages.
			If Me.PageSize > 0 Then
				Me.TotalPages = Math.Ceiling(value / Me.PageSize)			
			End If
			Me._TotalRecords = value
	        End Set
	End Property
		
	Public Property DisplayLastPage() As Boolean
	        Get
	                Return Me._DisplayLastPage
	        End Get
		Set
	            Me._DisplayLastPage = value
	        End Set
	End Property
	private _TotalPages As Integer
	private _PageIndex As Integer
	private _PageSize As Integer
	private _TotalRecords As Integer
	private _DisplayLastPage As Boolean
	' Control Declarations
       Public ReadOnly Property DepartmentID() As Global.BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                ' Each control property searches this control's tree by id on every access rather
                ' than caching the result.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"), Global.BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
       End Property
       Public ReadOnly Property DepartmentIDLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property
       ''' <summary>
       ''' HTML editor from the AJAX Control Toolkit; its Content property holds the description
       ''' markup.
       ''' </summary>
       Public ReadOnly Property Description() As Global.AjaxControlToolkit.HTMLEditor.Editor
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"), Global.AjaxControlToolkit.HTMLEditor.Editor)
            End Get
       End Property
       Public ReadOnly Property DescriptionLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property
       Public ReadOnly Property ExpirationDate() As Global.System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), Global.System.Web.UI.WebControls.TextBox)
            End Get
       End Property
       Public ReadOnly Property ExpirationDateLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property
       Public ReadOnly Property JobPosition() As Global.BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"), Global.BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
       End Property
       Public ReadOnly Property JobPositionLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPositionLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property
       Public ReadOnly Property OpenDate() As Global.System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), Global.System.Web.UI.WebControls.TextBox)
            End Get
       End Property
       Public ReadOnly Property OpenDateLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDateLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property
       Public ReadOnly Property Title() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Global.System.Web.UI.WebControls.Literal)
            End Get
       End Property

#End Region

#Region "Helper Properties"

       ''' <summary>
       ''' Shadows Page with the application page type, so Encrypt, Decrypt, GetResourceValue,
       ''' IsPageRefresh and the expression helpers can be called without casting.
       ''' </summary>
       Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
       End Property

#End Region

#Region " Events Code "

        ''' <summary>
        ''' Empty change handler attached in Control_Load; override it to react when the selection
        ''' changes.
        ''' </summary>
        Protected Overridable Sub DepartmentID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

        End Sub

        Protected Overridable Sub JobPosition_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)

        End Sub

        Protected Overridable Sub Description_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

        End Sub

        Protected Overridable Sub ExpirationDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

        End Sub

        Protected Overridable Sub OpenDate_TextChanged(ByVal sender As Object, ByVal args As EventArgs)

        End Sub

#End Region


       ' Get PageParams
       Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String 
			' Hands the URL to the page's expression evaluation together with this control, so
			' placeholders can be resolved through this control's EvaluateExpressions.
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String 
              Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' Resolves the URL against the current record. A failure in GetRecord is swallowed, but a
        ''' URL with a "{" placeholder and no record raises a localized error instead of returning
        ''' unresolved text.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String 
          Dim rec As Business.JobOpeningsRecord = Nothing
          Try
             rec = Me.GetRecord()
          Catch
          End Try
          If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
             ' Localization.
             Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
          End If
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String 
          Dim rec As Business.JobOpeningsRecord = Nothing
          Try
             rec = Me.GetRecord()
          Catch
          End Try
          If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
             ' Localization.
             Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
          End If
          ' includeSession chooses between the four-argument call and the call that passes False
          ' explicitly.
          If includeSession Then
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
          Else 
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False) 
          End If 
      End Function

        ''' <summary>
        ''' Never returns Nothing. Without a data source or a kept RecordUniqueId it hands back a new,
        ''' unsaved record that is not stored in DataSource.
        ''' </summary>
        Public Overridable Function GetRecord() As Business.JobOpeningsRecord

            ' The current DataSource wins. A kept id is used only when no record is loaded yet,
            ' and the result is not stored back into DataSource.
            If Me.DataSource IsNot Nothing Then
               Return Me.DataSource
            End If
            If Not RecordUniqueId Is Nothing AndAlso Not RecordUniqueId.Trim = "" Then
               Return Business.JobOpeningsTable.GetRecord(RecordUniqueId, True)
            End If

            Return New Business.JobOpeningsRecord()

        End Function


End Class
End Namespace
