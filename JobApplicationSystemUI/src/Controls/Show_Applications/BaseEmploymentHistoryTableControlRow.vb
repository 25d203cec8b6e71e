' Displays one employment history record as a read-only row inside a table of such records that
' sits under an application record. LoadData fetches the record using the key string kept in
' ViewState, or creates a blank record when there is no key. DataBind writes each column into a
' Literal as encoded text and stores the record's key, which later postbacks use to find the
' record again. PreRender reloads and rebinds the row when the page is refreshed or data has
' changed. The delete button removes the record inside a transaction and flags the enclosing table
' control to requery. The edit button fills the record key into an edit-page URL and redirects
' there.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Show_Applications

#Region "Section 1: Do not modify this section."
''' <summary>
''' Base class for one row of the employment history table. DataChanged, ResetData, IsNewRecord and
''' the _DataSource field come from BaseApplicationRecordControl. Every member is Overridable, so a
''' derived class can change any step without editing this one.
''' </summary>
Public Class BaseEmploymentHistoryTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to whichever EvaluateFormula overload matches the delegate's signature, so
        ''' data-source code can call back into this row to evaluate formulas.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        ''' <summary>
        ''' Empty Init handler, kept as a hook that a derived class can override.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
                
                    ' The browser confirm returns false when the user cancels, and returning false
                    ' from onClick stops the image button from posting back, so
                    ' DeleteRowButton1_Click runs only after the user confirms.
                    DeleteRowButton1.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
                  
                ' Handlers are attached on every Load, including postbacks, so that ASP.NET can
                ' raise the button's Click event later in the same request.
                AddHandler DeleteRowButton1.Click, AddressOf DeleteRowButton1_Click
                
                AddHandler EditRowButton1.Click, AddressOf EditRowButton1_Click

            
        End Sub

        ''' <summary>
        ''' Uses the key in RecordUniqueId when it is neither Nothing nor only whitespace. Otherwise
        ''' it installs a fresh record, and DataBind then leaves IsNewRecord True unless that record
        ''' reports IsCreated.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource 
            ' Read the row based on the RecordUniqueId in ViewState.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            ' A blank record gives the Set methods something to read, so they fall back to column
            ' defaults instead of failing on a missing record.
            Me.DataSource = New EmploymentHistoryRecord()
            
        End Sub

        ''' <summary>
        ''' Order matters here: the base bind runs first, then the per-column setters, and the key
        ''' and IsNewRecord are refreshed last from whatever DataSource now holds.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to values from the
            ' database record.  To do this, it calls the SetXXX methods for each of the
            ' columns in the record.

            MyBase.DataBind()

            ' Calls only the base implementation, because the override further down adds nothing
            ' of its own.
            Me.ClearControlsFromSession()
              
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, the controls keep whatever they showed before and IsNewRecord is
                ' not touched.
                Return
            End If

            
                    ' For each non-key column in the database record, call its SetXXX method.
                     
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
                      
            Me.SetDeleteRowButton1()
                    
            Me.SetEditRowButton1()

            
            ' Assumes the row is new until the record proves otherwise, so a record that was never
            ' created still counts as new and Delete skips it.
            Me.IsNewRecord = True
            
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                If Not DataSource.GetID() Is Nothing Then
                    ' The key is stored in XML form, and Delete later reverses it with
                    ' KeyValue.XmlToKey.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

        End Sub

         
        ''' <summary>
        ''' A specified value is formatted by the record and HTML-encoded. An unspecified value
        ''' shows the column's default passed through the column formatter. A result that is blank
        ''' after trimming becomes "&amp;nbsp;" so the table cell keeps its height.
        ''' </summary>
        Public Overridable Sub SetDateLeft()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateLeftSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
                ' A Literal writes its text as raw markup, so encoding makes an employer value
                ' such as "A&B" render as the text "A&B" (sent as "A&amp;B") instead of being read
                ' as markup.
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.DateLeft.Text = formattedValue
            Else
                Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
            End If
            
            ' Checks the trimmed text, so a value of "   " also becomes "&nbsp;". That replacement
            ' is assigned after the encoding step, so the browser renders it as a non-breaking
            ' space.
            If Me.DateLeft.Text Is Nothing OrElse Me.DateLeft.Text.Trim = "" Then
                Me.DateLeft.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as SetDateLeft, applied to the start date.
        ''' </summary>
        Public Overridable Sub SetDateStarted()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateStartedSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.DateStarted.Text = formattedValue
            Else
                Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
            End If
            
            If Me.DateStarted.Text Is Nothing OrElse Me.DateStarted.Text.Trim = "" Then
                Me.DateStarted.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as SetDateLeft, applied to the employer location text.
        ''' </summary>
        Public Overridable Sub SetEmployerLocation()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.EmployerLocation.Text = formattedValue
            Else
                Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
            End If
            
            If Me.EmployerLocation.Text Is Nothing OrElse Me.EmployerLocation.Text.Trim = "" Then
                Me.EmployerLocation.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as SetDateLeft, applied to the employer name.
        ''' </summary>
        Public Overridable Sub SetEmployerName()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.EmployerName.Text = formattedValue
            Else
                Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
            End If
            
            If Me.EmployerName.Text Is Nothing OrElse Me.EmployerName.Text.Trim = "" Then
                Me.EmployerName.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as SetDateLeft, applied to the job title.
        ''' </summary>
        Public Overridable Sub SetJobTitle()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.JobTitleSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.JobTitle.Text = formattedValue
            Else
                Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
            End If
            
            If Me.JobTitle.Text Is Nothing OrElse Me.JobTitle.Text.Trim = "" Then
                Me.JobTitle.Text = "&nbsp;"
            End If
        End Sub

         
        ''' <summary>
        ''' The label setters are empty, so each label keeps the text set in the page markup.
        ''' </summary>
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
        ''' The overload that all the others forward to. It creates an evaluator when none is
        ''' passed, replaces its variables with the given ones, and points it at the given record or
        ''' else at this row's DataSource. It then evaluates the formula and turns the result into a
        ''' string, with a Nothing result becoming "". A format is applied only when the formula
        ''' does not already contain "Format(".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, Byval variables as IDictionary(Of String, object), ByVal includeDS as boolean, Byval e As FormulaEvaluator) as String
            If e Is nothing Then
                e = new FormulaEvaluator(Nothing)
            End If   

            ' Clearing first means an evaluator passed in by a caller gets its variables replaced,
            ' not merged with leftovers from an earlier call.
            e.Variables.Clear()

            Dim enumerator As IEnumerator(Of KeyValuePair(Of string, object))
        
            If (Not variables Is Nothing) Then
                enumerator = variables.GetEnumerator()
                
                Do While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)        
                Loop 
            End If

            If dataSourceForEvaluate Is Nothing Then
                ' Falls back to the row's own record, which is Nothing if LoadData has not run
                ' yet.
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            
            e.CallingControl = Me
            Dim value As Object = e.Evaluate(formula)
            
            ' If the value returned is nothing we return an empty string.
            If value Is Nothing Then
                Return ""
            End If
            
            If Not String.IsNullOrEmpty(format) Then
                ' Skips the extra formatting when the formula formats itself, so a value is not
                ' formatted twice. For example, with format "d", the formula "DateStarted" goes
                ' through BaseFormulaUtilsGEN.Format, while "Format(DateStarted, ""d"")" returns
                ' value.ToString(). The match is case-sensitive, so "format(" in lowercase does
                ' not count.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If
            
            Return value.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads fill in defaults: no format, no variables, includeDS True and a
        ''' new evaluator, unless the caller supplies them.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, Byval variables as IDictionary(Of String, object), ByVal includeDS as boolean) as String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, Byval variables as IDictionary(Of String, object)) as String            
            Return EvaluateFormula(formula, dataSourceForEvaluate, format , variables, True, Nothing) 
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) as String            
            Return EvaluateFormula(formula, dataSourceForEvaluate, format , Nothing, True, Nothing) 
        End Function

        ''' <summary>
        ''' Passing an existing evaluator lets a caller reuse one instance, but its Variables are
        ''' still cleared by the full overload.
        ''' </summary>
        Public Overridable Function EvaluateFormula(
            ByVal formula As String, 
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
            Byval variables as IDictionary(Of String, object), 
            Byval e As FormulaEvaluator) as String            
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String,
             ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) as String            
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing) 
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS as boolean) as String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing) 
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String) as String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing) 
        End Function
    
        ''' <summary>
        ''' Empty hook that PreRender calls inside its transaction, before any rebinding.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
                      
        End Sub

        ''' <summary>
        ''' Saving starts by reloading the stored record so that columns without controls keep their
        ''' database values. Next it ties the record to the parent application, runs Validate, and
        ''' copies UI values through GetUIData. It writes to the database only if something changed,
        ''' but it always flags this row to rebind.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
            ' that fields that are not displayed are also properly initialized.
            Me.LoadData()
            
            ' Looks on the whole page for the control with this ID. CType yields Nothing when
            ' nothing is found, and throws when the control with that ID is of another type.
            Dim parentRecControl As ApplicationsRecordControl = CType(Me.Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
            If Not IsNothing(parentRecControl) AndAlso IsNothing(parentRecControl.DataSource) Then
                parentRecControl.LoadData()
            End If
            
            ' Throwing here stops the save before any field is changed or written. The message
            ' comes from the page resources.
            If IsNothing(parentRecControl) OrElse IsNothing(parentRecControl.DataSource) Then
                
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
                
            End If
            
            ' Sets ApplicantID to the parent record's ID0 on every save, so the row always points
            ' at the application shown on the page.
            Me.DataSource.ApplicantID = parentRecControl.DataSource.ID0
            
            ' 2. Validate the data.  (Put custom validation code in Validate method).
            Me.Validate()
                      
            ' 3. Set the values in the record with data from UI controls.   (Get the values from the UI controls in the GetUIData method). 
            Me.GetUIData()
             
            ' 4. Save data to the database if any value has changed, and set the DataChanged flag for the table control.
            If Me.DataSource.IsAnyValueChanged Then
                ' Both flag lines assume the row sits inside an EmploymentHistoryTableControl.
                ' Without one, GetParentControlObject gives Nothing and setting the flag throws.
                Me.DataSource.Save()
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
            End If
                    
            ' Setting these on the row makes Control_PreRender reload and rebind it in this
            ' request.
            Me.DataChanged = True
            Me.ResetData = True
             
        End Sub
        
        ''' <summary>
        ''' Each Get method below is empty here, so this read-only row copies no values from the UI
        ''' unless a derived class overrides them.
        ''' </summary>
        Public Overridable Sub GetUIData()
              
            Me.GetDateLeft()
              
            Me.GetDateStarted()
              
            Me.GetEmployerLocation()
              
            Me.GetEmployerName()
              
            Me.GetJobTitle()
            
        End Sub

        Public Overridable Sub GetDateLeft()
                                                         
        End Sub
        
        Public Overridable Sub GetDateStarted()
                                                         
        End Sub
        
        Public Overridable Sub GetEmployerLocation()
                                                         
        End Sub
        
        Public Overridable Sub GetEmployerName()
                                                         
        End Sub
        
        Public Overridable Sub GetJobTitle()
                                                         
        End Sub
        
      
        ''' <summary>
        ''' Returns Nothing, so no filter is applied at the row level.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            
            Return Nothing
        End Function

        
        ''' <summary>
        ''' SaveData calls Validate before GetUIData and before saving, so an exception thrown here
        ''' cancels the save.
        ''' </summary>
        Public Overridable Sub Validate() 
             
            ' Add custom validation here.
        
        End Sub 
        
        ''' <summary>
        ''' Uses IsNewRecord as restored from ViewState to decide whether there is anything to
        ''' delete, then rebuilds the key from the same XML string that DataBind stored.
        ''' </summary>
        Public Overridable Sub Delete()
            ' A new record has not been saved, so there is nothing to delete.
            If Me.IsNewRecord Then
                Exit Sub
            End If
                    
            ' 1. Read the record key based on the RecordUniqueId in ViewState.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
                     
            ' 2. Delete the record from the database.
            BaseEmploymentHistoryTable.DeleteRecord(pkValue)
             
            ' 3. Set DataChanged to True.
            ' This will cause the Data Source Control to requery the database when the page is refreshed.
             CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
             ' Like SaveData, this assumes a parent EmploymentHistoryTableControl exists, and its
             ' flags make the table requery so the deleted row disappears.
             CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' PreRender runs after the click handlers, so a delete or save done earlier in the request
        ''' is shown here. Rebinding is skipped when ErrorOnPage is set, so the failed state and its
        ''' alert stay on screen.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                        ' The binding may happen again at the click of a button that occurs later in the page lifecycle
                        
                        Me.LoadData()
                        Me.DataBind()
                      
                End If
            Catch ex As Exception
                ' Any load or bind failure is shown to the user as a script alert instead of
                ' ending the request. EndTransaction in Finally runs whether or not an error
                ' occurred.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        
        End Sub
        
        ''' <summary>
        ''' Calls only the base implementation and is kept as an override point.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
         
        End Sub    

        ''' <summary>
        ''' Calls only the base implementation and is kept as an override point.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
         
        End Sub

        ''' <summary>
        ''' Reads back the values SaveViewState wrote. A missing or blank entry leaves IsNewRecord
        ''' and CheckSum as they were. Boolean.Parse accepts the "True" and "False" strings produced
        ''' by ToString.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If

            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        ''' <summary>
        ''' Both values must be written before the base call, because MyBase.SaveViewState collects
        ''' ViewState at that moment.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()

            Me.ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function
        
        ''' <summary>
        ''' Empty hook, called from DataBind for the delete button.
        ''' </summary>
        Public Overridable Sub SetDeleteRowButton1()
                  
        End Sub
        
        ''' <summary>
        ''' Empty hook, called from DataBind for the edit button.
        ''' </summary>
        Public Overridable Sub SetEditRowButton1()
                  
        End Sub

        ''' <summary>
        ''' On a page refresh the delete is skipped, so resubmitting the same post does not run
        ''' Delete a second time, but the transaction is still committed. On failure the work is
        ''' rolled back, and ErrorOnPage stops PreRender from rebinding over the alert.
        ''' </summary>
        Public Overridable Sub DeleteRowButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
          
            Try
                DbUtils.StartTransaction
                
                If Not Me.Page.IsPageRefresh Then
                
                    
                    Me.Delete()
                
                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

          
        ''' <summary>
        ''' Builds the edit URL with a {PK} placeholder, passes RedirectStyle through when present,
        ''' and redirects only if filling in the expressions succeeded.
        ''' </summary>
        Public Overridable Sub EditRowButton1_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Dim url as String = "../EmploymentHistory/Edit-EmploymentHistory.aspx?EmploymentHistory={PK}"
            
            ' When the request has no RedirectStyle, the value is Nothing, and in VB Nothing <> ""
            ' is False, so nothing is appended.
            If Me.Page.Request("RedirectStyle") <> "" Then
                url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            
            Dim shouldRedirect As Boolean = True
            Try
                DbUtils.StartTransaction
                ' The row fills in placeholders from its own record first, then the page handles
                ' whatever is left. The True argument asks for the values to be encrypted.
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' On failure the user stays on this page with an alert, and no redirect happens.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                ' The session flag is set before Redirect because Redirect ends the current
                ' response.
                Me.Page.Response.Redirect(url)
            End If
        
        End Sub
        

        Public Overridable Property PreviousUIData() As Hashtable = New Hashtable()

        ''' <summary>
        ''' Kept in ViewState under a key specific to this row type, so the record key survives
        ''' postbacks. It holds the XML form written by DataBind.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseEmploymentHistoryTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEmploymentHistoryTableControlRow_Rec") = value
            End Set
        End Property
                
        ''' <summary>
        '''  Read property for DataSource
        ''' </summary>

        Public Shadows Property DataSource() As EmploymentHistoryRecord
            Get
                ' Shadows the base DataSource with a typed view of the same _DataSource field. The
                ' CType throws if that field holds a record of another type.
                Return CType(MyBase._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
                MyBase._DataSource = value
            End Set
        End Property
             
        
        Private _checkSum As String
        
        
        ''' <summary>
        ''' Saved to and restored from ViewState along with IsNewRecord.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        
        
        
        Private _TotalPages As Integer

        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not saved to
        ''' ViewState here, so they reset on each request.
        ''' </summary>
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

        Private _DisplayLastPage As Boolean

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
            

            ''' <summary>
            ''' Each of these properties searches the row's child controls by ID on every access and
            ''' returns Nothing when no control has that ID.
            ''' </summary>
            Public ReadOnly Property DateLeft() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property DateLeftLabel() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.Literal)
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
        
            Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property EmployerLocationLabel() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property EmployerNameLabel() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property JobTitle() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        
            Public ReadOnly Property JobTitleLabel() As System.Web.UI.WebControls.Literal
                Get
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), System.Web.UI.WebControls.Literal)
                End Get
            End Property
        

         
        ''' <summary>
        ''' Hands the URL to the page's EvaluateExpressions and passes this row along as the
        ''' control. The four-argument overload below uses the row's own EvaluateExpressions
        ''' instead.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        ''' <summary>
        ''' Tries to get the row's record and ignores any exception from doing so. If there is no
        ''' record and the URL contains "{", the placeholders cannot be filled, so it throws. A URL
        ''' without braces goes through even with no record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As EmploymentHistoryRecord = Nothing            
            Try
                rec = Me.GetRecord
            Catch exp As Exception ' No Primary records so Ignore and leave rec = nothing
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then      ' Primary Record not found               
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' Same record lookup as above. When includeSession is False, the five-argument overload is
        ''' called with False.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As EmploymentHistoryRecord = Nothing            
            Try
                rec = Me.GetRecord
            Catch exp As Exception ' No Primary records so Ignore and leave rec = nothing
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then      ' Primary Record not found               
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))       
            End If
                         
            If includeSession Then
                return EvaluateExpressions(url, arg, rec, bEncrypt)      
            Else
                return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End Function

        ''' <summary>
        ''' Prefers the record already loaded, and otherwise fetches it by key. Unlike LoadData, a
        ''' blank key that is not Nothing still reaches the fetch.
        ''' </summary>
        Public Overridable Function GetRecord() As EmploymentHistoryRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return Nothing
        End Function
      
        ''' <summary>
        ''' Shadows Page with a BaseApplicationPage view. The CType throws if the row is placed on a
        ''' page of another type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

    
End Class

#End Region

  
End Namespace
