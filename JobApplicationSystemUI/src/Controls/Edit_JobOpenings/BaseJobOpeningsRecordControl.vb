Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Edit_JobOpenings


''' <summary>
''' This is the edit form for one JobOpenings record. LoadData reads the record, DataBind fills the
''' field controls, and SaveData writes them back and then saves the related
''' ApplicationsTableControl.
''' </summary>
Public Class BaseJobOpeningsRecordControl
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' This control's EvaluateFormula is exposed as a delegate so formulas in the data layer can be
    ''' evaluated against this control.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        ' Change handlers are attached on every Load because handlers added in code are not kept
        ' across postbacks.
        AddHandler DepartmentID.SelectedIndexChanged, AddressOf DepartmentID_SelectedIndexChanged
        AddHandler JobPosition.SelectedIndexChanged, AddressOf JobPosition_SelectedIndexChanged
        AddHandler ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
        AddHandler OpenDate.TextChanged, AddressOf OpenDate_TextChanged
    End Sub

    Public Overridable Sub LoadData()
        ' Load the data from the database.  The relevant data is read into 
        ' the DataSource object.  You can then access the data via the
        ' DataSource object.
        '
        'Read the data for the row from the table and stick it into the
        'Data Source
    
        If (Not Me.RecordUniqueId Is Nothing) AndAlso (Not Me.RecordUniqueId.Trim = "") Then
            ' A record key already held in view state takes precedence over the query string, so
            ' postbacks keep editing the same opening without reading the URL again.
            Me.DataSource = BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        
        Dim wc As WhereClause = CreateWhereClause()
        
        Dim ctl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)
        If ctl IsNot Nothing Then
            ' The panel is shown by default and hidden again below when there is nothing to edit.
            ctl.Visible = True
        End If
        ' With no query to run, a blank record is bound so the column defaults appear in the
        ' controls, and the panel is hidden.
        If wc Is Nothing OrElse Not wc.RunQuery Then
            'Initialize an empty record so that the default values from the database will be
            'affected in the controls.
            Me.DataSource = New JobOpeningsRecord()
            If ctl IsNot Nothing Then
                ctl.Visible = False
            End If
            
            Return
        End If
        
        ' Retrieve the record from the database
        Dim recList() As JobOpeningsRecord = BaseJobOpeningsTable.GetRecords( _
                wc, Nothing, 0, 2)

        ' At most two rows are requested, starting at row 0. Only the first row is used.
        If recList.Length = 0 Then
            ' Note that this condition cannot occur in single record mode
            ' unless the user specifically put the URL together wrongly.  
            ' So we don't need to do anything.  The record list will be
            ' connected by the connector, therefore, we don't need to set 
            ' the data source.
            
            wc.RunQuery = False
            If ctl IsNot Nothing Then
                ctl.Visible = False
            End If


        Else
            ' The first row is read again by its own key, so the data source comes from a
            ' single-record fetch just as in the RecordUniqueId branch.
            Me.DataSource = BaseJobOpeningsTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            
        End If

    End Sub
       
    ''' <summary>
    ''' Load the various controls into the page.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind() 


        Me.ClearControlsFromSession()

        ' Nothing is bound when LoadData found no record. The session clear above has already run
        ' by this point.
        If Me.DataSource Is Nothing Then
            Return
        End If
        
        ' Make sure to call these in the appropriate order
        ' Also, don't get confused by the term Set.  Set in many
        ' cases also calls the Get functions.        
        
        ' Setting the Field Controls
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

      
        ' Initialize Panels, etc., if any
        Me.IsNewRecord = True
        ' IsNewRecord stays true unless the bound record already exists in the table. Delete and
        ' the saved view state both depend on this flag.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Not DataSource.GetID Is Nothing Then
                ' The key is refreshed from the bound record, so later loads in LoadData fetch it
                ' directly instead of going through the query string.
                Me.RecordUniqueId = DataSource.GetID.ToXmlString()
            End If
        End If
        
		
        Dim recApplicationsTableControl As ApplicationsTableControl
        Dim trackActive As Boolean = False
    
	
        ' Setup the filter and sort order for on this page for ApplicationsTableControl)
        recApplicationsTableControl = DirectCast(MiscUtils.FindControlRecursively(Page, "ApplicationsTableControl"), ApplicationsTableControl)
        ' On a page refresh the applications grid is reset before the relationship controls are
        ' set.
        If trackActive OrElse Page.IsPageRefresh() Then
            recApplicationsTableControl.ResetControl()
        End If
        
        ' Setting the Relationship Controls
        Page.SetControl("ApplicationsTableControl") 
    End Sub


    
    Public Overridable Sub SetDepartmentID()
        Dim fieldValue As String = Nothing
        ' There are three cases here. A stored value is shown as is. An existing record with no
        ' department shows "Please select" rather than the column default. A new record takes the
        ' column default.
        If DataSource IsNot Nothing AndAlso DataSource.DepartmentIDSpecified Then
            fieldValue = DataSource.DepartmentID.ToString()
        Elseif DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
            fieldValue = Nothing
        Else
            fieldValue = BaseJobOpeningsTable.DepartmentID.DefaultValue
        End If
        
            
        ' An empty value selects the placeholder item. Its value "--PLEASE_SELECT--" is the same
        ' one the popup receives as EmptyValue.
        If (fieldValue Is Nothing OrElse fieldValue = "") Then
            MiscUtils.ResetSelectedItem(Me.DepartmentID, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        End If
        Me.DepartmentID.SetFieldMaxLength(50)
        
        Dim selectedValueAsMemento As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)


        ' In case the value is not explicitly specified, try to figure out the value from
        ' other sources.
        If fieldValue IsNot Nothing AndAlso fieldValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.DepartmentID, fieldValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.DepartmentID, fieldValue) Then
            ' Get the display value
            
            Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            
            Dim wc As WhereClause = New WhereClause()
            
            ' When the stored ID matches neither a value nor a display text in the list, the
            ' department is looked up by ID0 so that an item can be added for it.
            filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(JobApplicationSystem.Business.BaseDepartmentsTable.ID0, fieldValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            
            wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
            
            Try
                ' Try to get a record from the database to populate the data for the quick select
                
                Dim tempQuickSelect() As JobApplicationSystem.Business.DepartmentsRecord = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
                
                Dim dFkaVal As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

                ' Only a single matching row is used. If the lookup finds nothing or throws, the
                ' selector keeps whatever was set above.
                If Not tempQuickSelect Is Nothing AndAlso tempQuickSelect.Length = 1 Then
                    Dim valueMember As String = Nothing
                    Dim valueDFKA As String = Nothing
                    
                    'Capture the foreign key value, instead of the TextField DFKA value
                    
                    If tempQuickSelect(0).ID0Specified Then        
                        valueMember = tempQuickSelect(0).ID0.ToString()
                    
                        Dim bIsExpandableFK As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)
                        
                        ' When display as is enabled, get raw value without format
                        ' for display with format value is set again on SetExpandibleFieldLabel method
                        If bIsExpandableFK AndAlso BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                            valueDFKA = BaseJobOpeningsTable.GetDFKA(tempQuickSelect(0), BaseJobOpeningsTable.DepartmentID)
                        End If
                        
                        ' Display text falls back in this order: the DFKA value for an expandable
                        ' key with display-as, then the formatted department Name, then the raw
                        ' ID. The added item therefore never has blank text.
                        If Not bIsExpandableFK Or String.IsNullOrEmpty(valueDFKA) Then
                            valueDFKA = tempQuickSelect(0).Format(JobApplicationSystem.Business.BaseDepartmentsTable.Name)
                        End If
                        
                        If valueDFKA Is Nothing OrElse valueDFKA.Trim = "" Then
                            valueDFKA = valueMember
                        End If
                        ' The item's value is the department ID and its text is the readable name,
                        ' so the ID is what gets posted back.
                        MiscUtils.ResetSelectedItem(Me.DepartmentID, New ListItem(valueDFKA, valueMember))
                        
                    End If
                 
                End If
            Catch
            End Try
        End If
            
    
        
        'Set the QuickSelector HREF
        Dim redirectUrl As String = Me.ModifyRedirectUrl("../Departments/Departments-QuickSelector.aspx", "", True)
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
        
        'Here we add the parameters to open the page in PopUp window for
        'the Lookup Control to launch the RDP page
        redirectUrl = redirectUrl & "?Target=" & DepartmentID.ClientID & "&DFKA=" & Page.Encrypt("Name", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        ' The click opens the quick-selector popup and returns false to stop the control's own
        ' click action. AutoPostBack is lower-cased because VB renders it as "True" or "False",
        ' which are not JavaScript literals.
        DepartmentID.Attributes("onClick") = "initializePopupPage(this, '" & redirectUrl & "', " & Convert.ToString(DepartmentID.AutoPostBack).ToLower & ", event); return false;"

    End Sub
    
    Public Overridable Sub SetDescription()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DescriptionSpecified Then        
            Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.Description)
        
            Me.Description.Content = formattedValue
    
        Else
            Me.Description.Content = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
        
        End If
    End Sub
    
    Public Overridable Sub SetExpirationDate()
        ' The short date pattern is lower-cased and stripped of single quotes because it is
        ' embedded in a single-quoted JavaScript string. For example, "M/d/yyyy" becomes
        ' "m/d/yyyy".
        Me.ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        If Not Me.DataSource Is Nothing AndAlso DataSource.ExpirationDateSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
            Me.ExpirationDate.Text = formattedValue
    
        Else
            ' Without a stored date, the field shows the column default, formatted the same way as
            ' a stored value.
            Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
        
        End If
        AddHandler ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
    End Sub
    
    Public Overridable Sub SetJobPosition()
        Dim fieldValue As String = Nothing
        If DataSource IsNot Nothing AndAlso DataSource.JobPositionSpecified Then
            fieldValue = DataSource.JobPosition.ToString()
        Elseif DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
            fieldValue = Nothing
        Else
            fieldValue = BaseJobOpeningsTable.JobPosition.DefaultValue
        End If
        
            
        If (fieldValue Is Nothing OrElse fieldValue = "") Then
            MiscUtils.ResetSelectedItem(Me.JobPosition, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        End If
        Me.JobPosition.SetFieldMaxLength(50)
        
        Dim selectedValueAsMemento As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)


        ' In case the value is not explicitly specified, try to figure out the value from
        ' other sources.
        If fieldValue IsNot Nothing AndAlso fieldValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.JobPosition, fieldValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.JobPosition, fieldValue) Then
            ' Get the display value
            
            Dim filter As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            
            Dim wc As WhereClause = New WhereClause()
            
            filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(JobApplicationSystem.Business.BasePositionsTable.ID0, fieldValue, BaseFilter.ComparisonOperator.EqualsTo, False))
            
            wc.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)
            
            Try
                ' Try to get a record from the database to populate the data for the quick select
                
                Dim tempQuickSelect() As JobApplicationSystem.Business.PositionsRecord = JobApplicationSystem.Business.BasePositionsTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
                
                Dim dFkaVal As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()

                If Not tempQuickSelect Is Nothing AndAlso tempQuickSelect.Length = 1 Then
                    Dim valueMember As String = Nothing
                    Dim valueDFKA As String = Nothing
                    
                    'Capture the foreign key value, instead of the TextField DFKA value
                    
                    If tempQuickSelect(0).ID0Specified Then        
                        valueMember = tempQuickSelect(0).ID0.ToString()
                    
                        Dim bIsExpandableFK As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.JobPosition)
                        
                        ' When display as is enabled, get raw value without format
                        ' for display with format value is set again on SetExpandibleFieldLabel method
                        If bIsExpandableFK AndAlso BaseJobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                            valueDFKA = BaseJobOpeningsTable.GetDFKA(tempQuickSelect(0), BaseJobOpeningsTable.JobPosition)
                        End If
                        
                        ' The same fallback order as for departments applies, with the position's
                        ' Title0 column as the readable text.
                        If Not bIsExpandableFK Or String.IsNullOrEmpty(valueDFKA) Then
                            valueDFKA = tempQuickSelect(0).Format(JobApplicationSystem.Business.BasePositionsTable.Title0)
                        End If
                        
                        If valueDFKA Is Nothing OrElse valueDFKA.Trim = "" Then
                            valueDFKA = valueMember
                        End If
                        MiscUtils.ResetSelectedItem(Me.JobPosition, New ListItem(valueDFKA, valueMember))
                        
                    End If
                 
                End If
            Catch
            End Try
        End If
            
    
        
        'Set the QuickSelector HREF
        Dim redirectUrl As String = Me.ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)
        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
        
        'Here we add the parameters to open the page in PopUp window for
        'the Lookup Control to launch the RDP page
        redirectUrl = redirectUrl & "?Target=" & JobPosition.ClientID & "&DFKA=" & Page.Encrypt("Title", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        JobPosition.Attributes("onClick") = "initializePopupPage(this, '" & redirectUrl & "', " & Convert.ToString(JobPosition.AutoPostBack).ToLower & ", event); return false;"

    End Sub
    
    Public Overridable Sub SetOpenDate()
        Me.OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        If Not Me.DataSource Is Nothing AndAlso DataSource.OpenDateSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
            Me.OpenDate.Text = formattedValue
    
        Else
            Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
        
        End If
        AddHandler OpenDate.TextChanged, AddressOf OpenDate_TextChanged
    End Sub
    
    Public Overridable Sub SetDepartmentIDLabel()
    End Sub
    
    Public Overridable Sub SetDescriptionLabel()
    End Sub
    
    Public Overridable Sub SetExpirationDateLabel()
    End Sub
    
    Public Overridable Sub SetJobPositionLabel()
    End Sub
    
    Public Overridable Sub SetOpenDateLabel()
    End Sub


    ''' <summary>
    ''' This method resets any state that is dependent upon the current logged in user.
    ''' </summary>
    ''' <remarks>This method is called from the LoggedInDelegate during login and logout processing.</remarks>
    Public Overridable Sub ResetControl()
    
    End Sub
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
           ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
           ByVal includeDS As Boolean, _
           ByVal e As FormulaEvaluator) As String
        
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' The caller may pass in an evaluator it reuses, so its variables are cleared before this
        ' call's set is copied in.
        e.Variables.Clear()
        
        If Not variables Is Nothing Then
            For Each Key As String In variables.Keys
                e.Variables.Add(Key, variables(key))
            Next
        End If

        If dataSourceForEvaluate Is Nothing Then
            ' Without an explicit record, formulas read from this control's current data source.
            e.DataSource = DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        
        Dim result As Object = e.Evaluate(formula)

        ' Check for null value.
        If result Is Nothing Then
            ' A null result comes back as an empty string, never as Nothing.
            Return ""
        End If

        ' Format the output, if format is specified
        Dim str As String
        If Not String.IsNullOrEmpty(format) Then
            ' It would be cool to use the IFormattable interface, but
            ' this only works with numbers
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                ' The format is applied only when the formula does not already call Format(, so a
                ' value is not formatted twice. An empty formula with a format still goes through
                ' BaseFormulaUtilsGEN.Format.
                str = BaseFormulaUtilsGEN.Format(result, format)
                Return str
            End If
        End If

        Return result.ToString()

    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
           ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
           ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
           ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
           ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
           ByVal variables As IDictionary(Of String, Object), _
           ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
           ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


    Public Overridable Sub RegisterPostback()
   
    End Sub
    
    
    Public Overridable Sub SaveData()
       
        ' Load the current database values into Data source.
        LoadData()
        
        ' If no record exists then we just return
        Dim ctl As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)
        ' LoadData hides this panel when no record matches, so a hidden panel means there is
        ' nothing to save. LoadData runs first so the data source holds the current database
        ' values before the UI values are copied over them.
        If Not Ctype(IsNothing(ctl), Boolean) AndAlso Not ctl.Visible Then
            
            Return
        End If

        ' If no record exists then we just return
        If IsNothing(Me.DataSource) Then
            Return
        End If
        
        ' Validation runs before the UI values are copied into the record.
        Validate()
           
        ' Next grab the values from the UI and save to the data source.
        Me.GetUIData()
        
        ' Only a change in some field value triggers a database write. An unchanged form makes no
        ' save call.
        If Me.DataSource.IsAnyValueChanged Then
            ' Save the data to the database
            Me.DataSource.Save()
        End If
    
        
        ' These flags make Control_PreRender reload and rebind the control after the save.
        Me.DataChanged = True
        Me.ResetData = True
		
		'Save data for all sub tables to their respective DBs
        Dim applicationsTableCtrl As ApplicationsTableControl
        applicationsTableCtrl = DirectCast(MiscUtils.FindControlRecursively(Page, "ApplicationsTableControl"), ApplicationsTableControl)
        ' The applications grid is saved after the opening itself, within the same request.
        applicationsTableCtrl.SaveData()
    End Sub

    ''' <summary>
    '''  Sets the value on the database record object with that from JobOpeningsTable.DepartmentID.
    ''' </summary>
    Public Overridable Sub GetDepartmentID()
        
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(DepartmentID), BaseJobOpeningsTable.DepartmentID)
		
        
    End Sub  
    
    ''' <summary>
    '''  Sets the value on the database record object with that from JobOpeningsTable.Description.
    ''' </summary>
    Public Overridable Sub GetDescription()
        
        Me.DataSource.Parse(Description.Content, BaseJobOpeningsTable.Description)
		
        
    End Sub  
    
    ''' <summary>
    '''  Sets the value on the database record object with that from JobOpeningsTable.ExpirationDate.
    ''' </summary>
    Public Overridable Sub GetExpirationDate()
        
        Me.DataSource.Parse(ExpirationDate.Text, BaseJobOpeningsTable.ExpirationDate)
		
        
    End Sub  
    
    ''' <summary>
    '''  Sets the value on the database record object with that from JobOpeningsTable.JobPosition.
    ''' </summary>
    Public Overridable Sub GetJobPosition()
        
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(JobPosition), BaseJobOpeningsTable.JobPosition)
		
        
    End Sub  
    
    ''' <summary>
    '''  Sets the value on the database record object with that from JobOpeningsTable.OpenDate.
    ''' </summary>
    Public Overridable Sub GetOpenDate()
        
        Me.DataSource.Parse(OpenDate.Text, BaseJobOpeningsTable.OpenDate)
		
        
    End Sub  
        
    Public Overridable Sub GetUIData()

        ' Get the values from the UI and assign to the corresponding record field
    
        GetDepartmentID()

        GetDescription()

        GetExpirationDate()

        GetJobPosition()

        GetOpenDate()

    End Sub

    ''' <summary>
    '''  This function gets the where clause for this page (from the query given
    ''' in the query string).
    ''' 
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
      
        ' Since we might add stuff to the where clause, make a local variable.
        Dim useSessionFilter As Boolean = False
        Dim useSessionSort As Boolean = False

        ' This table is not included in another table's Inner Filter
        JobOpeningsTable.Instance.InnerFilter = Nothing

        Dim wc As WhereClause = New WhereClause()
        
        Dim recordKey As String
        
                
        ' use a query string that uniquely describing the record    
        recordKey = Page.Decrypt(Page.Request.QueryString("JobOpenings"))
            
        If recordKey Is Nothing OrElse recordKey.Trim = "" Then
            ' A missing or blank "JobOpenings" query parameter is an error, not an empty form. The
            ' message has {URL} replaced with the parameter name.
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "JobOpenings"))
        End If
            
        ' The decrypted key is kept in session under this page-specific name, and it is written
        ' before the where clause is built.
        HttpContext.Current.Session.Item("QueryString in Edit-JobOpenings") = recordKey


        ' Either an XML-encoded key or a bare ID value is accepted. Both end up as an equality
        ' filter on ID0.
        If KeyValue.IsXmlKey(recordKey) Then
            Dim pkValue As KeyValue = KeyValue.XmlToKey(recordKey)
                
            '  If you encounter error on the following line, make sure that the proper parameter is passed to Edit-JobOpenings.rdp page.
            wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobOpeningsTable.ID0))

        Else
            ' probably a bookmarkable URL
            
            ' If you encounter error on the following line, make sure that the proper parameter is passed to Edit-JobOpenings.rdp page.
            wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, recordKey)
                
        End If

        Return wc
    
    End Function
    
    ''' <summary>
    '''  This function gets the where clause for this page, from the passed search text
    ''' in the quick search box.
    ''' 
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, _
        ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
      
        ' Since we might add stuff to the where clause, make a local variable.
        Dim useSessionFilter As Boolean

        ' This table is not included in another table's Inner Filter
        JobOpeningsTable.Instance.InnerFilter = Nothing        
        ' Add any other WhereClause stuff we need to.
        
        Dim wc As WhereClause = New WhereClause()
        
        ' Add the modification search criteria.
        ' Here is a simplistic example of how this is done.
        ' wc.iAND(JobOpeningsTable.Name, BaseFilter.ComparisonOperator.Starts_With, searchText)
        
        useSessionFilter = False        
        Dim useSessionSort As Boolean = False
        
        Dim appRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
        
        Return wc
    End Function

   
    Public Overridable Function FormatSuggestions( _
        ByVal prefixText As String, _
        ByVal resultItem As String, _
        ByVal columnLength As Integer, _
        ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, _
        ByVal AutoTypeAheadWordSeparators As String, _
        ByVal resultList As ArrayList) As Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, _
            AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, _
            AutoTypeAheadWordSeparators, resultList, False)
    End Function
    
    Public Overridable Function FormatSuggestions( _
        ByVal prefixText As String, _
        ByVal resultItem As String, _
        ByVal columnLength As Integer, _
        ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, _
        ByVal AutoTypeAheadWordSeparators As String, _
        ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
                
        'Removing the HTML tags to avoid partial tags in the auto suggestion
        If stripHTML Then
            ' Tags are stripped from both strings so matching works on visible text and a
            ' suggestion never ends inside a partial tag.
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        
        ' The match position is found case-insensitively under the current thread culture. A value
        ' of -1 means the prefix is not in the item.
        Dim indexOfMatchedString As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim displayText As String = ""
        Dim isSearched As Boolean = False
        Dim isTextFound As Boolean = False
        ' In words-starting mode, a match that is not at position 0 is searched for again as a
        ' separator followed by the prefix, so only word starts count.
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfMatchedString <> 0 Then
            Dim separators As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
            If separators.IsMatch(resultItem) Then
                indexOfMatchedString = separators.Match(resultItem).Index
                isSearched = True
            End If
            If indexOfMatchedString >= 0 AndAlso resultItem(indexOfMatchedString).ToString <> " " Then
                Dim separators2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                
                If separators2.IsMatch(resultItem) Then
                    indexOfMatchedString = separators2.Match(resultItem).Index
                    isSearched = True
                End If
            End If
        End If
        Dim position As Integer
        Dim startIndex, lastIndex As Integer
        ' Text is produced only when the match is at the start, a word-start match was found, or
        ' anywhere-in-string matching is on. Otherwise nothing is added and the result is False.
        If indexOfMatchedString = 0 Or isSearched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim separators3 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), Text.RegularExpressions.RegexOptions.IgnoreCase)
                
                If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If separators3.IsMatch(resultItem) Then
                        indexOfMatchedString = separators3.Match(resultItem).Index
                        isSearched = True
                    End If
                End If
                ' If the rest of the item from the match fits in columnLength, it is shown whole.
                ' Otherwise it is cut at word boundaries to about columnLength characters.
                If Len(resultItem) - indexOfMatchedString <= columnLength Then
                    If indexOfMatchedString = 0 Then
                        displayText = resultItem
                    Else
                        displayText = resultItem.Substring(indexOfMatchedString)
                    End If
                Else
                    displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfMatchedString, indexOfMatchedString + columnLength, StringUtils.Direction.forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' This is half the column width. CType rounds ties to the nearest even integer, so
                ' 15 gives 8 and 13 gives 6.
                Dim startRange As Integer = CType(columnLength / 2, Integer)
                
                If Len(resultItem) <= columnLength Then
                    displayText = resultItem
                Else
                    ' Near the end of the item the last columnLength characters are shown, and
                    ' near the start the first ones. Otherwise a window around the match is shown:
                    ' with columnLength 20 and a match at 30, that is characters 20 to 40.
                    If indexOfMatchedString + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - indexOfMatchedString < startRange Then
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
                    Else
                        If indexOfMatchedString <= startRange Then
                            displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.forward)
                        Else
                            displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfMatchedString - startRange, indexOfMatchedString - startRange + columnLength, StringUtils.Direction.both)
                        End If
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim separators4 As New System.Text.RegularExpressions.Regex("\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
                
                ' The display ends at the first whitespace after the end of the match, or at the end of
                ' the item. It is trimmed back to columnLength characters from there.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfMatchedString, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfMatchedString + 1) Else endOfMatch = indexOfMatchedString + 1
                If separators4.IsMatch(resultItem, endOfMatch) Then
                    indexOfMatchedString = separators4.Match(resultItem, endOfMatch).Index
                Else
                    indexOfMatchedString = resultItem.Length
                End If
                If indexOfMatchedString > Len(resultItem) Then
                    indexOfMatchedString = Len(resultItem)
                End If
                If indexOfMatchedString <= columnLength Then
                    displayText = resultItem.Substring(0, indexOfMatchedString)
                Else
                    displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfMatchedString - columnLength, indexOfMatchedString, StringUtils.Direction.backward)
                End If
            End If
            
            ' The prefix must still appear in the trimmed text. If cutting removed it, no
            ' suggestion is added.
            position = displayText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            
            If position < 0 Then
                Return False
            End If
            
            ' Only the line holding the match is kept. The text is cut at the first line break
            ' after the match, then at the last line break before it.
            Dim regsearch1 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase)
            
            startIndex = -1
            
            If regsearch1.IsMatch(displayText, position) Then
                startIndex = regsearch1.Match(displayText, position).Index
            End If
            
            If startIndex > -1 Then
                displayText = displayText.Substring(0, startIndex)
            End If
            
            Dim regsearch2 As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.RightToLeft)
            
            lastIndex = -1
            
            If regsearch2.IsMatch(displayText, position) Then
                lastIndex = regsearch2.Match(displayText, position).Index
            End If
            
            If lastIndex > -1 Then
                displayText = displayText.Substring(lastIndex + regsearch2.Match(displayText, position).Length)
            End If
            
            ' Empty and duplicate suggestions are skipped. The return value is True only when an
            ' entry was actually added.
            If Not String.IsNullOrEmpty(displayText) AndAlso Not resultList.Contains(displayText) Then
                resultList.Add(displayText)
                isTextFound = True
            End If
        End If
        Return isTextFound
    End Function

    Public Overridable Sub Validate()
        ' Ensure that the user has access to edit the data on this page.
        ' Checked at the table level now.
        
    End Sub

    Public Overridable Sub Delete()

        ' A record that was never created has no key to delete, so this returns without touching
        ' the table.
        If Me.IsNewRecord Then
            ' Cannot delete a record that has not yet been created.
            Return
        End If
        ' RecordUniqueId holds the XML form of the key, set in DataBind from the bound record.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
        JobApplicationSystem.Business.BaseJobOpeningsTable.DeleteRecord(pkValue)
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' The transaction spans the reload and the bind. EndTransaction sits in Finally, so it
            ' runs even when the reload throws.
            DbUtils.StartTransaction()
            
            Me.RegisterPostback()
            ' The reload is skipped after an error so the user's entries stay on screen. Otherwise
            ' it runs on a page refresh, or after SaveData has set DataChanged or ResetData.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                Me.LoadData()
                Me.DataBind()
                
            End If   

        Catch ex As Exception
            ' Errors are shown to the user as a script alert instead of propagating, so the page
            ' still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub
    
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        
    End Sub
    
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
    End Sub

    Protected Overrides Sub LoadViewState(savedState as Object)
        MyBase.LoadViewState(savedState)
        
        ' A blank or missing view state entry leaves IsNewRecord unchanged.
        Dim isNewRecordText As String = CStr(ViewState("IsNewRecord"))
        If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        End If
        
        Dim myCheckSum As String = CStr(ViewState("CheckSum"))
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If


    End Sub
    
    Protected Overrides Function SaveViewState As Object
        
        
        ' IsNewRecord and CheckSum are stored so LoadViewState can restore them on the next
        ' postback.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState
    End Function

    ' Generate the event handling functions for filter and search events.
    
    ' event handler for ValueChanged event of the DepartmentID control.
    Protected Overridable Sub DepartmentID_SelectedIndexChanged(sender As Object, args As EventArgs)
    
    End Sub
    
   ' event handler for ValueChanged event of the JobPosition control.
    Protected Overridable Sub JobPosition_SelectedIndexChanged(sender As Object, args As EventArgs)
    
    End Sub
    
   ' event handler for TextChanged event of the Description control.
    Protected Overridable Sub Description_TextChanged(sender As Object, args As EventArgs)
    
    End Sub
    
   ' event handler for TextChanged event of the ExpirationDate control.
    Protected Overridable Sub ExpirationDate_TextChanged(sender As Object, args As EventArgs)
    
    End Sub
    
   ' event handler for TextChanged event of the OpenDate control.
    Protected Overridable Sub OpenDate_TextChanged(sender As Object, args As EventArgs)
    
    End Sub
    

    Private _PreviousUIData As New Hashtable()

    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set (ByVal value As Hashtable)
          _PreviousUIData = value
        End Set
    End Property
     
    Public Property RecordUniqueId() As String
        Get
            ' The key is stored in view state so it survives postbacks. It stays Nothing until a
            ' key has been set, for example by DataBind.
            Return CType(Me.ViewState("BaseJobOpeningsRecordControl_Rec"), String)
        End Get
        Set (ByVal value As String)
            Me.ViewState("BaseJobOpeningsRecordControl_Rec") = value
        End Set
    End Property
    ' Controller properties
    
    Public Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
        Get
            Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
        End Get
        Set (ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
            Me._DataSource = value
        End Set
    End Property
      
    Private _checkSum As String        
    Public Overridable Property CheckSum() As String
        Get
            return _checkSum
        End Get
        Set (ByVal value As String)
            _checkSum = value
        End Set
    End Property

    Private _TotalPages As Integer
    ''' <summary>
    ''' The total pages of the query
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    
    Private _PageIndex As Integer
    ''' <summary>
    ''' The current page index
    ''' </summary>
    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    
    Private _PageSize As Integer
    ''' <summary>
    ''' The number of rows to show on a pageable control
    ''' </summary>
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
    ''' The total records of the query
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal value As Integer)
            ' TotalPages is derived only when PageSize is positive, so PageSize must be set first.
            ' For example, 45 records at 20 per page gives 3 pages. With PageSize 0, TotalPages
            ' keeps its old value.
            If PageSize > 0 Then
                TotalPages = CInt(System.Math.Ceiling(value / PageSize))
            End If
            _TotalRecords = value
        End Set
    End Property
    
    Private _DisplayLastPage As Boolean
    ''' <summary>
    ''' If set, the last page of the data is fetched when the control loads
    ''' </summary>
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    
   ' Controls    
    
    Public ReadOnly Property DepartmentID() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            ' Each control is looked up by its ID on every access; nothing is cached between
            ' calls.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property
    
    Public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property  
    
    Public ReadOnly Property Description() As AjaxControlToolkit.HTMLEditor.Editor
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"), AjaxControlToolkit.HTMLEditor.Editor)
        End Get
    End Property
    
    Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property  
    
    Public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    Public ReadOnly Property ExpirationDateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property  
    
    Public ReadOnly Property JobPosition() As BaseClasses.Web.UI.WebControls.QuickSelector
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"), BaseClasses.Web.UI.WebControls.QuickSelector)
        End Get
    End Property
    
    Public ReadOnly Property JobPositionLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPositionLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    Public ReadOnly Property OpenDateLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDateLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property  
    
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property  
  
    ''' <summary>
    ''' This method calls ModifyRedirectUrl method passing the current record 
    ''' Each call to redirect should call ModifyRedirectUrl method.
    ''' </summary>
    ''' <param name="url">the url string to modify</param>
    ''' <param name="arg">the argument string</param>
    ''' <returns>string</returns>
    Public Overrides Function ModifyRedirectUrl (url As String, arg As String, bEncrypt As Boolean ) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' This method calls ModifyRedirectUrl method passing the current record 
    ''' Each call to redirect should call ModifyRedirectUrl method.
    ''' </summary>
    ''' <param name="url">the url string to modify </param>
    ''' <param name="arg">the argument string</param>
    ''' <param name="includeSession">if true, sessionParams are processed.</param>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Overrides Function ModifyRedirectUrl (url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    ''' <summary>
    ''' This method calls EvaluateExpressions method passing the current record 
    ''' </summary>
    ''' <param name="url">the url string to modify </param>
    ''' <param name="arg">the argument string</param>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As JobOpeningsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            'can't find error
        End Try

        ' A URL with no "{" placeholders is evaluated even when no record could be found. Only a
        ' URL that needs record values throws here.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Query String could not be initialized. This will happen if some of the parameters are missing.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    ''' <summary>
    ''' This method calls EvaluateExpressions method passing the current record and current application session.
    ''' </summary>
    ''' <param name="url">the url string to modify </param>
    ''' <param name="arg">the argument string</param>
    ''' <param name="includeSession">if true, session params are processed</param>
    ''' <remarks></remarks>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As JobOpeningsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            'can't find error
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Query String could not be initialized. This will happen if some of the parameters are missing.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)   
        End If
    End Function

    ''' <summary>
    '''  This method returns the current record from the the data source
    ''' </summary>
    ''' <returns>JobOpeningsRecord</returns>
    Public Overridable Function GetRecord() As JobOpeningsRecord
        ' The bound data source is returned first. Failing that, the record is fetched by
        ' RecordUniqueId. With neither available this throws, and EvaluateExpressions catches that
        ' and treats the record as Nothing.
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Not RecordUniqueId Is Nothing Then
            Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecord(RecordUniqueId, True)
        End If

        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        
    End Function

    ''' <summary>
    ''' The Page instance that this Control is hosted in.
    ''' </summary>
    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            ' DirectCast throws InvalidCastException if the hosting page does not derive from
            ' BaseApplicationPage.
            Return DirectCast(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
    
End Class
  
End Namespace
