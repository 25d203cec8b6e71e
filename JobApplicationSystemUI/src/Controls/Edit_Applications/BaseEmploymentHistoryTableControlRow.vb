#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Edit_Applications


#Region "Section 2: The BaseEmploymentHistoryTableControlRow class."
    
'  The BaseEmploymentHistoryTableControlRow implements the Table Panel row.
' The BaseEmploymentHistoryTableControlRow implements code for a ROW within the the EmploymentHistoryTable table.
Public Class  BaseEmploymentHistoryTableControlRow
        Inherits BaseApplicationRecordControl
#Region "Formula delegates"
        ''' <summary>
        ''' The delegate is bound at construction to this instance's EvaluateFormula overload that
        ''' matches its signature. Calls through it therefore use this row's DataSource by default.
        ''' </summary>
        Public EvaluateFormulaDelegate As  BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
#End Region 'Formula delegates


        ' Hashtable of previous data values.
        Private _PreviousUIData As New  System.Collections.Hashtable
        
        
        
        
        ''' <summary>
        ''' CheckSum survives postbacks only through the "CheckSum" ViewState entry written in
        ''' SaveViewState.
        ''' </summary>
        Private _checkSum As String
        
        'Set by the framework depending if there are pages to display
        Private _TotalPages As Integer
        
        'Set by the framework depending on which pages this control is displayed.
        Private _PageIndex As Integer
        
        Private _DisplayLastPage As Boolean
        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
            
    
        End Sub

        ''' <summary>
        ''' Returning False from the confirm dialog cancels the postback, so DeleteRowButton1_Click
        ''' only runs after the user agrees.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            
                ' Setup the filter and search events.
                
                  Me.DeleteRowButton1.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
                  
                AddHandler Me.DeleteRowButton1.Click, AddressOf DeleteRowButton1_Click
                AddHandler Me.EditRowButton1.Click, AddressOf EditRowButton1_Click
                AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
                AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
                AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
                AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
                AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
    
              
        End Sub

  
 

        ''' <summary>
        ''' A RecordUniqueId that is Nothing, empty or only whitespace counts as no record, and a
        ''' new EmploymentHistoryRecord is used instead.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an array of records that can be assigned
            ' to the DataSource table control property.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Me.DataSource = New EmploymentHistoryRecord()
            
        End Sub

        ' Populate the UI controls using the DataSource 
        Overrides Public Sub DataBind()
            ' The DataBind method binds the user interface controls to       
            ' the values from the record.  This is done by building a where clause based on the DataBindings
            ' specified for each object from the UI and getting the values to display by calling the Parse method.
            ' Other methods used in the binding process are PopulateDropDownList, GetHTMLFormatedData, and GetDropDownItemsToBeSelected.
            ' Here is the order in which the binding methods are called:
            '     1. PopulateDropDownLists
            '     2. Initialize View State variables
            '     3. Initialize Records PerPage
            '     4. LoadData
            '          GetHTMLFormattedData
            '     5. DataBind UI controls        
          
            ' Call the base class method first always.
            MyBase.DataBind()  ' This calls OnDataBinding and DataBindChildren.
            

            ' Session-held control values are cleared even when DataSource is Nothing. In that
            ' case the early return leaves IsNewRecord and RecordUniqueId as they were.
            Me.ClearControlsFromSession()
            If Me.DataSource Is Nothing Then
                Return
            End If
            
          
              
                ' Setup the binding for DateLeft control on RowEditTemplate.
                Me.SetDateLeft()
              
              
                ' Setup the binding for DateLeftLabel control on RowEditTemplate.
                Me.SetDateLeftLabel()
              
                ' Setup the binding for DateStarted control on RowEditTemplate.
                Me.SetDateStarted()
              
              
                ' Setup the binding for DateStartedLabel control on RowEditTemplate.
                Me.SetDateStartedLabel()
              
                ' Setup the binding for EmployerLocation control on RowEditTemplate.
                Me.SetEmployerLocation()
              
              
                ' Setup the binding for EmployerLocationLabel control on RowEditTemplate.
                Me.SetEmployerLocationLabel()
              
                ' Setup the binding for EmployerName control on RowEditTemplate.
                Me.SetEmployerName()
              
              
                ' Setup the binding for EmployerNameLabel control on RowEditTemplate.
                Me.SetEmployerNameLabel()
              
                ' Setup the binding for JobTitle control on RowEditTemplate.
                Me.SetJobTitle()
              
              
                ' Setup the binding for JobTitleLabel control on RowEditTemplate.
                Me.SetJobTitleLabel()
              
              
                ' Setup the binding for DeleteRowButton1 control on RowEditTemplate.
                Me.SetDeleteRowButton1()
              
              
                ' Setup the binding for EditRowButton1 control on RowEditTemplate.
                Me.SetEditRowButton1()
              
                    
            
            Me.IsNewRecord = True
            
            ' IsNewRecord stays True unless the record reports IsCreated. Only then is
            ' RecordUniqueId set to the ID's XML form, which Delete turns back into a key with
            ' KeyValue.XmlToKey. Both sides must use the same XML format.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                        If Not Me.DataSource.GetID() Is Nothing Then Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                    
            End If
            Dim bLoadListSearchDefault As Boolean = False
            
                          
            
        End Sub
  
        
        ' Setup the binding for DateLeft control on RowEditTemplate.
        Public Overridable Sub SetDateLeft()
            
                    ' A value kept in PreviousUIData wins over the record. Exit Sub then also
                    ' skips the onkeyup attribute and the TextChanged handler on that path.
                    If PreviousUIData.ContainsKey(DateLeft.ID) Then
                        Me.DateLeft.Text = PreviousUIData(DateLeft.ID).ToString()
                        Exit Sub
                    End If
                
                    ' The culture's short date pattern is passed to the client DateFormat script.
                    ' Single quotes are removed because the pattern sits inside a single-quoted
                    ' script literal. Example: "dd.MM.yyyy" becomes "dd.mm.yyyy"; "M/d/yyyy"
                    ' becomes "m/d/yyyy".
                    Me.DateLeft.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
                 
            ' When DateLeftSpecified is False, the text box shows the column's default value,
            ' formatted by the column itself.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateLeftSpecified Then        
                
                        Dim formattedValue As System.String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
                        Me.DateLeft.Text = formattedValue
                    
            Else
                
                        Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
					End If
                        AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
                    
        End Sub

        ' Setup the binding for DateStarted control on RowEditTemplate.
        Public Overridable Sub SetDateStarted()
            
                    If PreviousUIData.ContainsKey(DateStarted.ID) Then
                        Me.DateStarted.Text = PreviousUIData(DateStarted.ID).ToString()
                        Exit Sub
                    End If
                
                    Me.DateStarted.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
                 
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateStartedSpecified Then        
                
                        Dim formattedValue As System.String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
                        Me.DateStarted.Text = formattedValue
                    
            Else
                
                        Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
					End If
                        AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
                    
        End Sub

        ' Setup the binding for EmployerLocation control on RowEditTemplate.
        Public Overridable Sub SetEmployerLocation()
            
                    If PreviousUIData.ContainsKey(EmployerLocation.ID) Then
                        Me.EmployerLocation.Text = PreviousUIData(EmployerLocation.ID).ToString()
                        Exit Sub
                    End If
                
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then        
                
                        Dim formattedValue As System.String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
                        Me.EmployerLocation.Text = formattedValue
                    
            Else
                
                        Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
					End If
                        AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
                    
        End Sub

        ' Setup the binding for EmployerName control on RowEditTemplate.
        Public Overridable Sub SetEmployerName()
            
                    If PreviousUIData.ContainsKey(EmployerName.ID) Then
                        Me.EmployerName.Text = PreviousUIData(EmployerName.ID).ToString()
                        Exit Sub
                    End If
                
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then        
                
                        Dim formattedValue As System.String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
                        Me.EmployerName.Text = formattedValue
                    
            Else
                
                        Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
					End If
                        AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
                    
        End Sub

        ' Setup the binding for JobTitle control on RowEditTemplate.
        Public Overridable Sub SetJobTitle()
            
                    If PreviousUIData.ContainsKey(JobTitle.ID) Then
                        Me.JobTitle.Text = PreviousUIData(JobTitle.ID).ToString()
                        Exit Sub
                    End If
                
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobTitleSpecified Then        
                
                        Dim formattedValue As System.String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
                        Me.JobTitle.Text = formattedValue
                    
            Else
                
                        Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
					End If
                        AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
                    
        End Sub

    
        ' Setup the binding for DateLeftLabel control on RowEditTemplate.
        Public Overridable Sub SetDateLeftLabel()
            
        End Sub
    
        ' Setup the binding for DateStartedLabel control on RowEditTemplate.
        Public Overridable Sub SetDateStartedLabel()
            
        End Sub
    
        ' Setup the binding for EmployerLocationLabel control on RowEditTemplate.
        Public Overridable Sub SetEmployerLocationLabel()
            
        End Sub
    
        ' Setup the binding for EmployerNameLabel control on RowEditTemplate.
        Public Overridable Sub SetEmployerNameLabel()
            
        End Sub
    
        ' Setup the binding for JobTitleLabel control on RowEditTemplate.
        Public Overridable Sub SetJobTitleLabel()
            
        End Sub
    
       
        ''' <summary>
        ''' The evaluator's variables are cleared before the given ones are copied in, so a
        ''' passed-in evaluator loses any variables it held. With no dataSourceForEvaluate, the
        ''' formula runs against this row's DataSource.
        ''' </summary>
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
            If e Is Nothing Then 
                e = New FormulaEvaluator(Nothing)
            End If
            
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object))
                enumerator =  variables.GetEnumerator
                While enumerator.MoveNext
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If
            
        
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource =   Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me

            Dim resultObj As System.Object
            resultObj =  e.Evaluate(formula)
            ' A formula that evaluates to Nothing gives an empty string and is never formatted.
            If resultObj Is Nothing Then
                Return ""
            End If
            'check if dev has already formatted the value in the formula 
            If Not String.IsNullOrEmpty(format) Then
                    ' The format is applied only when the formula text has no "Format(" call,
                    ' which is a case-sensitive match. Example: formula "Format(DateLeft, 'd')"
                    ' with format "d" returns the result's ToString unchanged.
                    If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
                    End If
            End If
            Return resultObj.ToString()
        End Function
	
		''' <summary>
		''' The shorter overloads all call the six-argument version. includeDS is True and a new
		''' evaluator is used unless the caller gives them.
		''' </summary>
		Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object), includeDS As Boolean) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
		End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, format As String, variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, variables As System.Collections.Generic.IDictionary(Of String, Object), e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
		Public Overridable Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
		End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        Public Overridable Sub RegisterPostback()
	    End Sub

        ' Update the record in the database based on the data in user interface controls. 
        Public Overridable Sub SaveData() 
            ' LoadData runs first, so the UI values are parsed into a fresh record: the stored one
            ' when RecordUniqueId is set, otherwise a new unsaved one.
            Me.LoadData()
        
            ' The parent is found by the control ID "ApplicationsRecordControl". If its record is
            ' not loaded yet, it is loaded once; if the control or its record is still missing,
            ' the save stops with an exception before anything is written.
            Dim parentDS As ApplicationsRecordControl = DirectCast(Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
            If Not IsNothing(parentDS) AndAlso IsNothing(parentDS.DataSource) Then
                parentDS.LoadData()
            End If
            If IsNothing(parentDS) OrElse IsNothing(parentDS.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            ' The applicant link is set from the parent's ID0 on every save, before the UI values
            ' are parsed in.
            Me.DataSource.ApplicantID = parentDS.DataSource.ID0
            
       
            ' Validate runs before GetUIData, so an override sees the record before this
            ' postback's text box values are parsed into it.
            Me.Validate()

            Me.GetUIData()
            
            ' Save is called only when some value changed. DataChanged and ResetData below are
            ' still set either way, so Control_PreRender reloads and rebinds the row.
            If Me.DataSource.IsAnyValueChanged Then
            
                Me.DataSource.Save()
                ' This assumes the row sits inside an EmploymentHistoryTableControl. Otherwise the
                ' lookup returns Nothing and setting the property throws.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
            End If
            
            Me.DataChanged = True
            Me.ResetData = True
            
       End Sub

        
            ''' <summary>
            ''' Each Get method parses its text box into the matching DataSource column. The
            ''' DataSource must already be loaded.
            ''' </summary>
            Public Overridable Sub GetUIData()
                    Me.GetDateLeft()
                    Me.GetDateStarted()
                    Me.GetEmployerLocation()
                    Me.GetEmployerName()
                    Me.GetJobTitle()
            End Sub
        
        
            Public Overridable Sub GetDateLeft() 
                    Me.DataSource.Parse(Me.DateLeft.Text, EmploymentHistoryTable.DateLeft)
            End Sub
        
            Public Overridable Sub GetDateStarted() 
                    Me.DataSource.Parse(Me.DateStarted.Text, EmploymentHistoryTable.DateStarted)
            End Sub
        
            Public Overridable Sub GetEmployerLocation() 
                    Me.DataSource.Parse(Me.EmployerLocation.Text, EmploymentHistoryTable.EmployerLocation)
            End Sub
        
            Public Overridable Sub GetEmployerName() 
                    Me.DataSource.Parse(Me.EmployerName.Text, EmploymentHistoryTable.EmployerName)
            End Sub
        
            Public Overridable Sub GetJobTitle() 
                    Me.DataSource.Parse(Me.JobTitle.Text, EmploymentHistoryTable.JobTitle)
            End Sub
        

        ''' <summary>
        ''' This always returns Nothing. The row loads its record by RecordUniqueId instead of a
        ''' where clause.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        
            ' Create a where clause for the primary key
            ' This function should only be overwritten in rare cases.
            ' The CreateWhereClause that is generated inside the base class (and the other partial classes)
            ' will generate a where clause using the columns marked as primary key. 
            
            Dim hasFilters As Boolean = False
            Dim founddirty As Boolean = False
            Dim isSearchClause As Boolean = False
        
            
            Return Nothing
        End Function

        
        ''' <summary>
        ''' SaveData calls this hook before the UI values are parsed into the record.
        ''' </summary>
        Public Overridable Sub Validate()
            
        End Sub
        
        ' Delete the current record from the database
        Public Overridable Sub Delete()
            ' Delete the data object from the database
            ' You may want to clear this object after the delete operation so that
            ' the user interface does not show stale data.
            If Not Me.IsNewRecord Then
                ' RecordUniqueId holds the XML key written by DataBind. New rows are never deleted
                ' here because they have no stored key.
                Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
                
                EmploymentHistoryTable.DeleteRecord(pk)
                ' Set DataChanged so that subsequent operations like refresh on list will know to clear cache and query database.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
            End If
        End Sub
        
       
        ''' <summary>
        ''' A hidden row, for example one removed with the delete button, is not reloaded or
        ''' rebound.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
	        If Me.Visible = False Then
	            Return
	        End If

            Try
                DbUtils.StartTransaction
                Me.RegisterPostback
         
                ' The reload is skipped after an error on the page, so values the user typed
                ' survive. Otherwise it runs only on a page refresh or after DataChanged or
                ' ResetData was set.
                If (Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData)) Then
                    ' Re-load the data from database table into data source.
                    Me.LoadData() 
                    ' Data bind the set of UI controls with newly loaded data.
                    Me.DataBind() 
                    
                End If
                
                
        
            Catch ex As Exception
                ' Exceptions during the reload appear as a script alert rather than failing the
                ' page. EndTransaction in Finally always runs.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

       
    
     
        ' To customize, override this method in BaseEmploymentHistoryTableControlRow.
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
    
        
        End Sub
        
        ' To customize, override this method in BaseEmploymentHistoryTableControlRow.
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
             
        End Sub

     
        ' To customize, override this method in EmploymentHistoryTableControlRow.
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
           
            ' A missing or blank entry leaves IsNewRecord and CheckSum at their current values.
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        ' To customize, override this method in EmploymentHistoryTableControlRow.
        Protected Overrides Function SaveViewState() As Object
            ' These entries must be written before MyBase.SaveViewState, or they would not be part
            ' of the saved state. LoadViewState reads them back with Boolean.Parse, which accepts
            ' the "True" or "False" written by ToString.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState
        End Function
        
    'Sets the built-in DeleteButton's visibility
         Public Overridable Sub SetDeleteRowButton1()
            
                     
            
        End Sub
        
    'Sets the built-in EditButton's visibility
         Public Overridable Sub SetEditRowButton1()
            
                     
            
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub DeleteRowButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' Clicking delete does not touch the database here. A saved row is only queued through
            ' the parent's AddToDeletedRecordIds and then hidden. A new row is just hidden, since
            ' it has no key to delete.
            Try
                DbUtils.StartTransaction
                
                ' On a page refresh the click is ignored, so reposting the same request does not
                ' queue the row a second time.
                If Not Me.Page.IsPageRefresh Then
                
                    Dim parentCtl As EmploymentHistoryTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
                    If Not IsNothing(parentCtl) Then
                        If Not Me.IsNewRecord Then
                            ' This cast assumes the runtime object is an
                            ' EmploymentHistoryTableControlRow. A plain
                            ' BaseEmploymentHistoryTableControlRow would throw
                            ' InvalidCastException here.
                            parentCtl.AddToDeletedRecordIds(CType(Me, EmploymentHistoryTableControlRow))
                        End If
                    
                        ' Hiding the row also makes Control_PreRender skip reloading and rebinding
                        ' it. SetFormulaControls then runs after the row is hidden, so the
                        ' parent's formula controls are refreshed without it.
                        Me.Visible = False
                        parentCtl.SetFormulaControls()
                    End If
                End If
            Catch ex As Exception
                ' On failure the transaction is rolled back and ErrorOnPage is set.
                ' Control_PreRender then skips the reload, so the user's entries stay on screen
                ' with the alert.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        ' event handler for ImageButton
        Public Overridable Sub EditRowButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' The {PK} token is filled from this row's record by ModifyRedirectUrl. Without a
            ' record, EvaluateExpressions throws; the catch below then cancels the redirect and
            ' shows the message.
            Dim url As String = "../EmploymentHistory/Edit-EmploymentHistory.aspx?EmploymentHistory={PK}" 
            
            ' A RedirectStyle value on the current request is carried over to the target URL.
            If Me.Page.Request("RedirectStyle") <> "" Then
                url &= "&RedirectStyle=" &  Me.Page.Request("RedirectStyle")
            End If
            
            Dim shouldRedirect As Boolean = True
            
            Dim errorMessage As String = ""
        
            ' NOTE: 
            ' - If this page is part of a popup, this code redirects the opener page to a new url and closes the popup.
            ' - If this page is not part of a popup, this code redirects the current page to a new url.
            ' - If this is a popup and the opener is not available, the popup does not close and the user is left with the current page.
            
            Try
                DbUtils.StartTransaction
                
              
                ' The row expands its own tokens first. The page then handles whatever tokens
                ' remain.
                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
              
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If shouldRedirect Then
                ' Response.Redirect(url) ends the response by throwing ThreadAbortException. It is
                ' kept outside the Try so that exception is not caught as an error and shown as an
                ' alert. ShouldSaveControlsToSession is set first because nothing after the
                ' redirect runs.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        ' Save the changed value. 
        Protected Overridable Sub DateLeft_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
        End Sub

        ' Save the changed value. 
        Protected Overridable Sub DateStarted_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
        End Sub

        ' Save the changed value. 
        Protected Overridable Sub EmployerLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
        End Sub

        ' Save the changed value. 
        Protected Overridable Sub EmployerName_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
        End Sub

        ' Save the changed value. 
        Protected Overridable Sub JobTitle_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
        End Sub


        
        ' Get previous data that is stored in hidden field.
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                ' The Set methods read this table by control ID. An entry replaces the record
                ' value for that control.
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property

        ' Stores the value that uniquely identifies a record in the database table.
        public Property RecordUniqueId() As String 
            Get
                ' The record key is kept in ViewState, so it survives postbacks without reloading
                ' the record.
                Return CType(ViewState("BaseEmploymentHistoryTableControlRow_Rec"), String)
            End Get
            Set(Byval value As String)
                ViewState("BaseEmploymentHistoryTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' This casts the base _DataSource. If it holds any other record type, the getter throws
        ''' InvalidCastException.
        ''' </summary>
        Public Shadows Property DataSource() As EmploymentHistoryRecord
            Get
                 Return CType(Me._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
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
    
        'Reads and sets the TotalPage to this value
        Public Property TotalPages As Integer
            Get
                return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
    
        'Reads and sets the PageIndex to this value
        Public Property PageIndex As Integer
            Get
                return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
    
        'Reads and sets the DisplayLastPage to this value
        Public Property DisplayLastPage As Boolean
            Get
                return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
    
      
            
        ' Controls
        
        Public ReadOnly Property DateLeft() As System.Web.UI.WebControls.TextBox
            Get
                ' Each access searches the control tree again. If no control has this ID the
                ' result is Nothing, and callers such as SetDateLeft would then throw.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property DateLeftLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property DateStartedLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property DeleteRowButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property EditRowButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property EmployerLocationLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property EmployerNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property JobTitle() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
        Public ReadOnly Property JobTitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        Public ReadOnly Property SelectRow2() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow2"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        

        ''' <summary>
        ''' Both overloads expand URL tokens with this row as the context.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
            
        End Function
		
		Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As JobApplicationSystem.Business.EmploymentHistoryRecord = Nothing
            
            
            ' Errors from GetRecord are swallowed. A missing record matters only when the URL
            ' still contains a "{" token; a URL without braces goes through with rec as Nothing.
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Report Error.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
         
            
        
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        
        End Function
		Public Overrides Function EvaluateExpressions(url as String, arg As String, bEncrypt as Boolean, ByVal includeSession As Boolean) As String
            Dim rec As JobApplicationSystem.Business.EmploymentHistoryRecord = Nothing
          
      
            Try
                rec = Me.GetRecord()
            Catch 
            End Try
           
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Report Error.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
           
        
            ' With includeSession False, the extra False argument is passed on to the base
            ' overload.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If  
            
        End Function
        
    
        ''' <summary>
        ''' The in-memory DataSource is preferred, so unsaved edits are used. Otherwise the record
        ''' is fetched by RecordUniqueId. Unlike LoadData, a blank but non-Nothing id is still
        ''' passed to GetRecord here.
        ''' </summary>
        Public Overridable Function GetRecord() As JobApplicationSystem.Business.EmploymentHistoryRecord
        
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            
            If Not Me.RecordUniqueId Is Nothing Then
                return BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing
        End Function
        
        ' Get the page object.
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' DirectCast throws if the hosting page does not derive from BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

      
End Class


#End Region

  
End Namespace
