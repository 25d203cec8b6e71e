Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Collections.Generic

Namespace Controls.Add_Departments

Public Class JobOpeningsTableControlRow
    Inherits BaseJobOpeningsTableControlRow

End Class

Public Class JobOpeningsTableControl
    Inherits BaseJobOpeningsTableControl

End Class

Public Class DepartmentsRecordControl
    Inherits BaseDepartmentsRecordControl

End Class

#Region "Section 1: Do not modify this section."


Public Class BaseJobOpeningsTableControlRow
        Inherits BaseApplicationRecordControl
#Region "Event Handler "

    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

                    ' When the user cancels the confirm box, the onClick script returns false and
                    ' the click never posts back.
                    Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
                AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click


                AddHandler Me.JobPosition.SelectedIndexChanged, AddressOf JobPosition_SelectedIndexChanged
                AddHandler Me.Description.TextChanged, AddressOf Description_TextChanged
                AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
                AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged
        End Sub

        Public Overridable Sub LoadData()
            ' Load the data from the database.  LoadData reads in the data given a
            ' primary key.  It will populate a datasource control with a record.  In
            ' order to do this, it needs to have a record to request.  This can either
            ' be specified by the RecordUniqueId property, or in the case of a parent
            ' table/child table relationship, the parent table's control will set the
            ' RecordUniqueId.
            '
            ' If this is a parent table (it has children in other tables), then when
            ' the RecordUniqueId is set, it will cascade the setting to the child table
            ' controls.  This happens in RecordUniqueId.Set.
            '
            ' If you are binding your data source control to an SqlDataSource or
            ' LinqDataSource, then you can use the following call to bind it:
            '   C#:  theDataSourceControl = JobOpeningsTable.GetRecord(recordUniqueId, true);
            ' or
            '   VB:  theDataSourceControl = JobOpeningsTable.GetRecord(recordUniqueId, true)
            ' You can then use theDataSourceControl in the DataSourceID of the
            ' a GridView, DetailsView, FormsView, etc.  For example:
            '   aGridView.DataSourceID = theDataSourceControl.ID
            '
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                        Me.DataSource = JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
                    Else		' 2) Make sure you create the record in the event the user might click a button.
                        Me.DataSource = New JobOpeningsRecord
                    End If

        End Sub ' LoadData

    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from the 
        ' database record.  To do this, it calls the SetXXX for each field on the panel.
        ' These functions are called in the order that the fields appear on the
        ' panel, from top to bottom and left to right.  Within each field's
        ' set function, it will bind the value from the record to the user interface
        ' control.  Since it starts with the first field and works its way down, if
        ' the set function for one field depends on the value of a prior field, you
        ' should put a call to the prior field's set function at the beginning of 
        ' the current field's set function.  (The binding code is smart enough to realize
        ' that it only needs to bind each field once.)

        MyBase.DataBind()
            ' Clear out all the controls on the page, reset the control properties, and set
            ' their values from the values in the database.

            Me.ClearControlsFromSession()
        ' With no record, the controls keep whatever values they already hold. The Set methods
        ' below are not run.
        If Me.DataSource Is Nothing Then
        return
        End If
        ' Bind the data to the form fields.
        Me.SetDescription()
        	Me.SetDescriptionLabel()
        Me.SetExpirationDate()
        	Me.SetExpirationDateLabel()
        Me.SetJobPosition()
        	Me.SetJobPositionLabel()
        Me.SetOpenDate()
        	Me.SetOpenDateLabel()
        Me.SetDeleteRowButton()
        ' Both flags are recomputed on every bind. Delete relies on IsNewRecord being False and on
        ' RecordUniqueId holding the key as XML, which KeyValue.XmlToKey turns back into a key.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Not (((CType(Me.DataSource,PrimaryKeyRecord)).GetID()) Is Nothing) Then
                    Me.RecordUniqueId = (CType(Me.DataSource,PrimaryKeyRecord)).GetID().ToXmlString()
                End If
        End If
        
    End Sub ' DataBind

    Public Overridable Sub SetDescription()

        ' A value cached from the previous postback takes precedence over the record. When there
        ' is no record value, the column default is shown.
        If Me.PreviousUIData.ContainsKey(Me.Description.ID) Then
            Me.Description.Text = Me.PreviousUIData(Me.Description.ID).ToString()
        Else
            ' No value found in UI cache, read it from DataSource: Me.DataSource.Description
            If Not DataSource Is Nothing AndAlso Me.DataSource.DescriptionSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.Description)
                Me.Description.Text = formattedValue
            Else
                Me.Description.Text = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
            End If
        End If
        AddHandler Me.Description.TextChanged, AddressOf Description_TextChanged
    End Sub

    Public Overridable Sub SetExpirationDate()

        If Me.PreviousUIData.ContainsKey(Me.ExpirationDate.ID) Then
            Me.ExpirationDate.Text = Me.PreviousUIData(Me.ExpirationDate.ID).ToString()
        Else
            ' No value found in UI cache, read it from DataSource: Me.DataSource.ExpirationDate
            Me.ExpirationDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            If Not DataSource Is Nothing AndAlso Me.DataSource.ExpirationDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
                Me.ExpirationDate.Text = formattedValue
            Else
                Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
            End If
        End If
        AddHandler Me.ExpirationDate.TextChanged, AddressOf ExpirationDate_TextChanged
    End Sub

    Public Overridable Sub SetJobPosition()

        Dim selectedValue As String = Nothing
        If Me.PreviousUIData.ContainsKey(Me.JobPosition.ID) Then
            selectedValue = If(Me.PreviousUIData(Me.JobPosition.ID) Is Nothing, Nothing, Me.PreviousUIData(Me.JobPosition.ID).ToString())
        ' With no cached value, these branches set selectedValue. A record that holds a JobPosition shows it. A
        ' saved record without one shows nothing. A record that was never saved gets the column
        ' default.
        ElseIf Not DataSource Is Nothing AndAlso Me.DataSource.JobPositionSpecified Then
            selectedValue = Me.DataSource.JobPosition.ToString()
        Else
            If Not DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                selectedValue = Nothing
            Else
                selectedValue = JobOpeningsTable.JobPosition.DefaultValue
            End If
        End If
        ' Nothing or an empty string leaves the list holding only the localized "Please select"
        ' item with value "--PLEASE_SELECT--".
        If selectedValue Is Nothing OrElse selectedValue = ""  Then
            MiscUtils.ResetSelectedItem(Me.JobPosition, New System.Web.UI.WebControls.ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        End If
        
        Me.JobPosition.SetFieldMaxLength(50)
        Dim values As IDictionary(Of String, Object) = new Dictionary(Of String, Object)
        Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)
                ' The database is queried only when the value matches neither an item value nor an
                ' item's display text already in the list. The value is then looked up by
                ' PositionsTable.ID0, and at most one row is read (offset 0, count 1).
                If Not selectedValue Is Nothing AndAlso selectedValue.Trim() <> "" _
                    AndAlso Not MiscUtils.SetSelectedValue(Me.JobPosition, selectedValue) _
                    AndAlso Not MiscUtils.SetSelectedDisplayText(Me.JobPosition, selectedValue) Then
                                                Dim foreignKeyFilter as CompoundFilter = new CompoundFilter( CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                        Dim fKWhereClause as WhereClause = new WhereClause()
                        foreignKeyFilter.AddFilter(New ColumnValueFilter(PositionsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))

                        fKWhereClause.AddFilter(foreignKeyFilter, CompoundFilter.CompoundingOperators.And_Operator)
                    ' Any lookup error is swallowed, and the list keeps the state it had before
                    ' this block.
                    Try
                        Dim aRecord As PositionsRecord() = PositionsTable.GetRecords(fKWhereClause, New OrderBy(False, False), 0, 1)
                        If Not (aRecord is Nothing) AndAlso (aRecord.Length = 1) Then
                            Dim indexFieldValue As String = Nothing
                            Dim displayFieldValue As String = Nothing
                                If aRecord(0).ID0Specified Then
                                    indexFieldValue = aRecord(0).ID0.ToString()
                                    Dim displayAsRecord As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.JobPosition)
                                    If displayAsRecord AndAlso JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                                        displayFieldValue = JobOpeningsTable.GetDFKA(aRecord(0), JobOpeningsTable.JobPosition)
                                    End If
                                    ' The display text falls back in steps: first the display-as
                                    ' text when it applies, then the formatted Title0, and last
                                    ' the raw ID. For example, position 7 with a blank title shows
                                    ' as "7".
                                    If Not displayAsRecord Or String.IsNullOrEmpty(displayFieldValue) Then
                                        displayFieldValue = aRecord(0).Format(PositionsTable.Title0)
                                    End If
                                     If displayFieldValue Is Nothing OrElse displayFieldValue.Trim() = "" Then
                                               displayFieldValue = indexFieldValue
                                     End If
                                    MiscUtils.ResetSelectedItem(Me.JobPosition, New System.Web.UI.WebControls.ListItem(displayFieldValue, indexFieldValue))
                                End If

                        End If
                    Catch
                    End Try
                End If



        ' The popup must use the same "--PLEASE_SELECT--" value as the placeholder item set above,
        ' so that clearing the choice in the popup maps back to "nothing selected". Every query
        ' argument except Target is passed through Page.Encrypt.
        Dim redirectUrl As String = Me.ModifyRedirectUrl("../Positions/Positions-QuickSelector.aspx", "", True)        
                        redirectUrl = Page.ModifyRedirectUrl(redirectUrl, "", True)
        redirectUrl = redirectUrl & "?Target=" & Me.JobPosition.ClientID & "&DFKA=" & Page.Encrypt("Title", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        ' Returning false cancels the normal click, so the browser opens the selector instead of
        ' posting back. AutoPostBack is written as a lowercase JavaScript literal, for example
        ' "true", which tells the popup whether to post back after a choice.
        Me.JobPosition.Attributes("onClick") = "initializePopupPage(this, '" & redirectUrl & "', " & Convert.ToString(Me.JobPosition.AutoPostBack).ToLower & ", event); return false;"
    End Sub

    Public Overridable Sub SetOpenDate()

        If Me.PreviousUIData.ContainsKey(Me.OpenDate.ID) Then
            Me.OpenDate.Text = Me.PreviousUIData(Me.OpenDate.ID).ToString()
        Else
            ' No value found in UI cache, read it from DataSource: Me.DataSource.OpenDate
            Me.OpenDate.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower & "')")
            If Not DataSource Is Nothing AndAlso Me.DataSource.OpenDateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
                Me.OpenDate.Text = formattedValue
            Else
                Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
            End If
        End If
        AddHandler Me.OpenDate.TextChanged, AddressOf OpenDate_TextChanged
    End Sub

    Public Overridable Sub SetDescriptionLabel()

    End Sub
    Public Overridable Sub SetExpirationDateLabel()

    End Sub
    Public Overridable Sub SetJobPositionLabel()

    End Sub
    Public Overridable Sub SetOpenDateLabel()

    End Sub

    ' Handle the EvaluateFormula function calls from the DataSource
    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' Variables are cleared before the supplied ones are copied in. Values left on a passed-in
        ' evaluator from an earlier call do not carry over.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            Dim en As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While en.MoveNext
                e.Variables.Add(en.Current.Key, en.Current.Value)
            Loop
        End If
        ' With no record supplied, formulas are evaluated against this row's record.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim result As Object = e.Evaluate(formula)
        ' A formula that yields Nothing returns an empty string, never Nothing.
        If result Is Nothing Then     ' recast result to the proper type in case it is an empty string
            Return ""
        Else
            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not already call Format(, so a
                ' value is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                End If
            End If
        End If
        Return result.ToString
    End Function

    ''' <summary>
    ''' Each shorter overload fills the missing arguments and forwards to the full version. The
    ''' defaults are no format, no variables, includeDS True, and a new evaluator.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String, includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
    End Function

    Public Overridable Overloads Function EvaluateFormula(formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Sub RegisterPostback()
      
    End Sub ' RegisterPostback

    Public Overridable Sub SaveData()
      


        ' Load the Data from the database in case it has changed, 
        ' regardless if IsDataChanged is set or not.
        Me.LoadData()

        ' The parent is located by the control ID "DepartmentsRecordControl". Renaming that
        ' control on the page makes every row save fail with Err:NoParentRecId.
        Dim parent As DepartmentsRecordControl = CType(Me.Page.FindControlRecursively("DepartmentsRecordControl"), DepartmentsRecordControl)
        If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
            ' This should never happen since the parent control should already have loaded its Data record.
            ' To be safe, we'll have the parent control load it all again.
            parent.LoadData()
        End If

        If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
            Throw New Exception((CType(Me.Page,BaseApplicationPage)).GetResourceValue("Err:NoParentRecId","JobApplicationSystem"))
        End If

        ' The foreign key is assigned before GetUIData. The row is always attached to the parent's
        ' ID0, whatever the form contains.
        Me.DataSource.DepartmentID = parent.DataSource.ID0

        	
                        ' Validate the data before saving

                        Me.Validate()

        ' Get data from user interface and save to the DataSource
        Me.GetUIData()

                        ' Update the DB only if anything has been changed
        If Me.DataSource.IsAnyValueChanged Then
            Me.DataSource.Save()
                        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"),JobOpeningsTableControl).DataChanged = True
                        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"),JobOpeningsTableControl).ResetData = True
                    End If
        Me.DataChanged = True
        Me.ResetData = True


    End Sub

    Public Overridable Sub GetUIData()
        Me.GetDescription()
        Me.GetExpirationDate()
        Me.GetJobPosition()
        Me.GetOpenDate()
    End Sub

    Public Overridable Sub GetDescription()

        Me.DataSource.Parse(Me.Description.Text, JobOpeningsTable.Description)
    End Sub

    Public Overridable Sub GetExpirationDate()

        Me.DataSource.Parse(Me.ExpirationDate.Text, JobOpeningsTable.ExpirationDate)

    End Sub

    Public Overridable Sub GetJobPosition()

        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.JobPosition), JobOpeningsTable.JobPosition)

    End Sub

    Public Overridable Sub GetOpenDate()

        Me.DataSource.Parse(Me.OpenDate.Text, JobOpeningsTable.OpenDate)

    End Sub


    Public Overridable Function CreateWhereClause() As WhereClause

        Return Nothing

    End Function

    
    Public Overridable Sub Validate()
      
    End Sub

    Public Overridable Sub Delete()

        ' If this is a new record, we are done.
        If Me.IsNewRecord Then
            Return
        End If

        ' Delete the record.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        JobOpeningsTable.DeleteRecord(pkValue)


        ' Reset the data on the table control and the datachanged flag.
        ' This will conserve database resources and force the table control to reload
        ' its datasource.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"),JobOpeningsTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"),JobOpeningsTableControl).ResetData = True

    End Sub
  


    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' PreRender event is raised just before page is being displayed. 
        ' The page calls the data Control_PreRender method of all of its controls 
        ' (including user controls) that require data binding. Most controls 
        ' implement the Control_PreRender method to handle data binding automatically. 
        ' You can override the Control_PreRender method in your custom control or page 
        ' to provide custom data binding of constituent elements.
        
        Try
                        DbUtils.StartTransaction()

            Me.RegisterPostback()

            ' After an error, no reload or rebind happens, so the user's entered values stay on
            ' screen for correction.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Reload the data from the database.
                Me.LoadData()

                ' Reset the data on the screen in case the data changed.
                Me.DataBind()
            End If
        Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub ' Control_PreRender

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

    End Sub ' SaveControlsToSession

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

    End Sub ' ClearControlsFromSession

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' The flags round-trip as strings written by SaveViewState. A missing or blank value
        ' leaves the current setting unchanged. Boolean.Parse accepts the "True" and "False" text
        ' that ToString produced.
        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If Not IsNothing(isNewRecord) AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If Not IsNothing(myCheckSum) AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If


    End Sub

    Protected Overrides Function SaveViewState() As Object

        ' IsNewRecord and CheckSum are written here so that LoadViewState can restore them on the
        ' next postback.
        ViewState("IsNewRecord") =  IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState()

    End Function

    Public Overridable Sub SetDeleteRowButton()

    End Sub

    ' event handler for ImageButton
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        Try
            DbUtils.StartTransaction()

            ' On a browser refresh of the same postback, nothing is queued or hidden, so a delete
            ' is not repeated.
            If Not Me.Page.IsPageRefresh Then
                Dim tc As JobOpeningsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl)
                If Not IsNothing(tc) Then
                    ' Rows that were never saved are only hidden. Saved rows are queued on the
                    ' table control and are not deleted here. The row is hidden whether or not it
                    ' was saved.
                    If Not Me.IsNewRecord Then
                        tc.AddToDeletedRecordIds(CType(Me, JobOpeningsTableControlRow))
                    End If
                    Me.Visible = False
                    ' The formula controls are recalculated after hiding, so totals no longer
                    ' count this row.
                    tc.SetFormulaControls()
                End If
            End If
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            Me.Page.ErrorOnPage = True
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction()
        End Try
    End Sub

    Protected Overridable Sub JobPosition_SelectedIndexChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub Description_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub ExpirationDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

    Protected Overridable Sub OpenDate_TextChanged(ByVal sender As Object, ByVal args As System.EventArgs)

    End Sub

#End Region

#Region "Helper Properties"

   '*****************************
            public Overridable Property PreviousUIData As Hashtable = New Hashtable()
    ''' <summary>
    ''' RecordUniqueId is kept in ViewState, so the row's key survives postbacks without a database
    ''' read.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseJobOpeningsTableControlRow_Rec") = value
        End Set
    End Property

    Public Property DataSource() As JobOpeningsRecord
        Get
            Return CType(Me._DataSource, JobOpeningsRecord)
        End Get
        Set(ByVal value As JobOpeningsRecord)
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
        Dim _checkSum As String 


    ' Tracks The last response of the total number of pages while binding records.    
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            If (Me._TotalPages <> value) Then
                Me._TotalPages = value
            End If
        End Set
    End Property
    
    Dim _TotalPages As Integer


    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            If (Me._PageIndex <> value) Then
                Me._PageIndex = value
            End If
        End Set
    End Property
    
    Private _PageIndex As Integer
               
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    
    Private _DisplayLastPage As Boolean

    ''' <summary>
    ''' Each control property searches the control tree on every access. Code that uses one
    ''' repeatedly can keep it in a local variable.
    ''' </summary>
    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton) 
        End Get
    End Property

    Public ReadOnly Property Description() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.TextBox) 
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

    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox) 
        End Get
    End Property


#End Region

#Region "Helper Functions"

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As JobOpeningsRecord = Nothing
        ' Failures while fetching the record are ignored. Only a URL that contains "{", and so
        ' needs record values, raises the localized error.
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As JobOpeningsRecord = Nothing
        ' As above, lookup failures are ignored unless the URL contains "{" and so needs the
        ' record.
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If (includeSession) Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else 
            Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
        End If
    End Function

    ''' <summary>
    ''' The in-memory record wins. Otherwise the record is read by RecordUniqueId. The result is
    ''' Nothing when there is neither.
    ''' </summary>
    Public Overridable Function GetRecord() As JobOpeningsRecord

        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Not Me.RecordUniqueId Is Nothing Then
            Return JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
        End If

        Return Nothing

    End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page,BaseApplicationPage)
        End Get
    End Property


#End Region

End Class ' BaseJobOpeningsTableControlRow


#End Region

End Namespace
