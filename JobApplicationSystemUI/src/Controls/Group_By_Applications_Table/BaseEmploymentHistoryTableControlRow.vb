' Shows one employment history record as a row of read-only Literal controls inside a nested
' table, and handles loading, saving, deleting and formula or URL evaluation for that record. The
' record's key lives in view state as RecordUniqueId: DataBind writes it, and LoadData, GetRecord
' and Delete read it back to find the same record on later requests. On each PreRender the row
' reloads and rebinds only when the page is refreshed or a DataChanged or ResetData flag is set,
' and binding fills each field through its Set method. SaveData ties the record to the enclosing
' ApplicationsTableControlRow, saves it, and flags the enclosing EmploymentHistoryTableControl so
' it reloads.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Group_By_Applications_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' One row of an EmploymentHistoryTableControl, which in turn sits inside an
''' ApplicationsTableControlRow; SaveData and Delete find both ancestors by those names.
''' </summary>
Public Class BaseEmploymentHistoryTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
#End Region

#Region "Event Handlers"


        ''' <summary>
        ''' AddressOf binds this delegate to the EvaluateFormula overload whose signature matches
        ''' the delegate type, so data source code can call back into this row's formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        
        ''' <summary>
        ''' Init and Load do no work here; loading and binding happen in Control_PreRender.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
                
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
        End Sub

#End Region

#Region "Helper Properties"
        
            Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty Hashtable, so the getter returns Nothing only if a caller assigns
        ''' Nothing.
        ''' </summary>
        Private _PreviousUIData As New Hashtable

        ''' <summary>
        ''' Holds the XML form of the record's key under a class-specific view state key, so it
        ''' survives postbacks while the record object itself does not.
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
        ''' Shares the base class's _DataSource field and only narrows its type, so setting the base
        ''' DataSource to another record type makes this getter's cast fail.
        ''' </summary>
        Public Shadows Property DataSource() As EmploymentHistoryRecord
            Get
                Return CType(Me._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
                Me._DataSource = value
            End Set
        End Property

    

    
            ''' <summary>
            ''' Kept across postbacks by SaveViewState and LoadViewState.
            ''' </summary>
            Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String

    
            ''' <summary>
            ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not written to
            ''' view state, so they start at their defaults on each request.
            ''' </summary>
            Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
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

#End Region
        
#Region "Helper Functions"

        ''' <summary>
        ''' Passes this row as the context, so the page resolves URL expressions against this row's
        ''' record.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
                    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' includeSession is passed on, so session values are left out of the URL when it is
        ''' False.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            
                    ' Sends the call to this class's own four-argument EvaluateExpressions, which
                    ' selects a base overload according to includeSession.
                    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
          
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            

            ' A failure in GetRecord is swallowed and leaves rec as Nothing; the next check turns
            ' that into an error only when the URL actually needs record data.
            Dim rec As EmploymentHistoryRecord = Nothing
            Try
                rec = Me.GetRecord
            Catch ex As Exception
            End Try
            ' A URL with no "{" contains nothing to fill in from the record, so it is still
            ' evaluated even when rec is Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                ' "Error in population of the record data source needed to populate the hyperlink."
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function


        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            
                    Dim rec As EmploymentHistoryRecord = Nothing
                    Try
                        rec = Me.GetRecord
                    Catch ex As Exception

                    End Try
                    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                        ' Localization.
                        ' "Error in population of the record data source needed to populate the hyperlink."
                        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
                    End If
            
                    ' When includeSession is True, the overload without the extra flag is used;
                    ' when it is False, False is passed on so session values are left out.
                    If includeSession Then
                        Return EvaluateExpressions(url, arg, rec, bEncrypt)
                    Else
                        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                    End If
          
        End Function

        ''' <summary>
        ''' Prefers the record already in memory, then a fresh fetch by RecordUniqueId, and
        ''' otherwise returns Nothing, which is the case for a row that was never bound.
        ''' </summary>
        Public Overridable Function GetRecord() As EmploymentHistoryRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If

            If Me.RecordUniqueId IsNot Nothing Then
                Return EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Narrows the hosting page to BaseApplicationPage so members such as ErrorOnPage and
        ''' GetResourceValue can be used; the cast fails on any other page type.
        ''' </summary>
        Public ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
#End Region

#Region "Page Events Not Handled By Base Class"
        ' These functions allow the base class to be shared between the Details and the Table control.
        ' These functions, if defined will be called by the base class.

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                    ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                    ByVal format As String, _
                                                    ByVal variables As IDictionary(Of String, Object), _
                                                    ByVal includeDS As Boolean, _
                                                    ByVal e As FormulaEvaluator) As String

            ' Each call without an evaluator gets a new one, so callers that pass one in can reuse
            ' it across calls.
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Clearing first keeps variables from an earlier call on a reused evaluator from
            ' leaking into this one; it also means the Add calls below cannot hit a duplicate key,
            ' because dictionary keys are unique.
            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each entry As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(entry.Key, entry.Value)
                Next
            End If

            ' With no explicit record, the formula is evaluated against this row's DataSource,
            ' which is Nothing until LoadData or binding has set it.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim o As Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing renders as an empty string rather than failing.
            If o Is Nothing Then
                Return ""
            End If

            ' The format argument is applied only when the formula does not already call Format(;
            ' for example, formula "Format(x, ...)" with format "c" returns o.ToString unchanged,
            ' while a plain field formula with format "c" goes through BaseFormulaUtilsGEN.Format.
            ' An empty formula with a format is formatted.
            If Not String.IsNullOrEmpty(format) _
                   AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
            End If
            Return o.ToString
        End Function

        ''' <summary>
        ''' The shorter overloads below all end in the six-argument version, filling any omitted
        ''' argument with format Nothing, variables Nothing, includeDS True or evaluator Nothing.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                              ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                              ByVal format As String, _
                                                              ByVal variables As IDictionary(Of String, Object), _
                                                              ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
                                                                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                                                ByVal format As String, _
                                                                ByVal variables As IDictionary(Of String, Object)) As String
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


            
        ''' <summary>
        ''' Empty hook that Control_PreRender calls on every request, before loading and binding.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

#End Region

#Region "Save Data Functions"
        
        ''' <summary>
        ''' Reloads DataSource from RecordUniqueId first, so any record object already in memory is
        ''' replaced; with no stored key this yields a new, unsaved record.
        ''' </summary>
        Public Overridable Sub SaveData()
            
            Me.LoadData()

            ' The parent row's record supplies the foreign key; if the parent has not loaded yet
            ' it is loaded here, and a parent that is still missing is an error.
            Dim parentTableControlRow As ApplicationsTableControlRow = _
                  CType(Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControlRow"), ApplicationsTableControlRow)
 
            If Not IsNothing(parentTableControlRow) AndAlso IsNothing(parentTableControlRow.DataSource) Then
                parentTableControlRow.LoadData()
            End If

            If IsNothing(parentTableControlRow) OrElse IsNothing(parentTableControlRow.DataSource) Then
                ' The parent table control row record could not be found for this 1:N relationship control row. Ensure that the page object zero has the correct row foreign key ID set from a 1:1 relationship.
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            
            ' The foreign key is set before Validate and GetUIData, so both see the record already
            ' linked to the parent application.
            Me.DataSource.ApplicantID = parentTableControlRow.DataSource.ID0
            
            Me.Validate()

            Me.GetUIData()

            ' The record is written only when some value changed; the enclosing table is then
            ' flagged so it reloads and rebinds all its rows.
            If Me.DataSource.IsAnyValueChanged Then
                
                Me.DataSource.Save()
                
                CType(Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
                CType(Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
            End If

            ' The row's own flags are set even when nothing was saved, so Control_PreRender
            ' reloads and rebinds this row.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Called by SaveData after Validate; it runs the per-field Get methods in this fixed
        ''' order.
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
        ''' Returns Nothing, so no filter is supplied by this row.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause



            Return Nothing
        End Function

        ''' <summary>
        ''' Empty hook called by SaveData after the foreign key is set and before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()
                
        End Sub

        Public Overridable Sub Delete()

            
            ' A record that was never saved has no stored key, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If

            ' RecordUniqueId is the XML string DataBind produced from the record's ID, and
            ' XmlToKey turns it back into a key.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            
                        
            
            EmploymentHistoryTable.DeleteRecord(pk)

            
            ' The enclosing table is flagged so its rows are reloaded and the deleted record no
            ' longer shows.
            CType(Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
            CType(Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
        End Sub

        
#End Region

#Region "Visibility"


#End Region

#Region "Localization"

        ''' <summary>
        ''' All work runs inside one database transaction that the Finally block ends whether or not
        ''' an error occurred; errors are shown to the user as a script alert instead of
        ''' propagating.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                
                Me.RegisterPostback()

                        
                ' Rebinding is skipped when the page already reports an error; otherwise it
                ' happens on a refresh or when a save or delete has set DataChanged or ResetData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    
                    Me.DataBind()
                End If
            Catch ex As Exception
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

        ''' <summary>
        ''' The values are restored only when non-blank, so a missing entry keeps the current
        ''' defaults; Boolean.Parse accepts the "True" and "False" text that SaveViewState writes.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            
            MyBase.LoadViewState(savedState)
            
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If (isNewRecord IsNot Nothing) AndAlso (isNewRecord.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If            
            
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If (myCheckSum IsNot Nothing) AndAlso (myCheckSum.Trim <> "") Then
                Me.CheckSum = myCheckSum
            End If
            
        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' These entries are written before MyBase.SaveViewState so that they are included in
            ' the state it returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

#End Region

        
#Region "Utility Properties"

        ''' <summary>
        ''' Each access searches the row's control tree by ID, so every Set method repeats the
        ''' search each time it touches its Literal.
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

        ''' <summary>
        ''' A value present on the record is formatted by the record and HTML-encoded. Otherwise the
        ''' column's default value is formatted by the column and is not encoded. A result that is
        ''' blank after trimming becomes a non-breaking space so the cell still renders content. The
        ''' other Set field methods below follow the same steps.
        ''' </summary>
        Public Overridable Sub SetDateLeft()
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateLeftSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.DateLeft.Text = formattedValue
            Else
                Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
            End If

            If Me.DateLeft.Text Is Nothing OrElse Me.DateLeft.Text.Trim = "" Then
                Me.DateLeft.Text = "&nbsp;" 
            End If
        End Sub

        ''' <summary>
        ''' Empty hook; DataBind calls each Set label method right after its field's Set method.
        ''' </summary>
        Public Overridable Sub SetDateLeftLabel()
        End Sub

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

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the start date.
        ''' </summary>
        Public Overridable Sub SetDateStarted()
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DateStartedSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.DateStarted.Text = formattedValue
            Else
                Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
            End If

            If Me.DateStarted.Text Is Nothing OrElse Me.DateStarted.Text.Trim = "" Then
                Me.DateStarted.Text = "&nbsp;" 
            End If
        End Sub

        Public Overridable Sub SetDateStartedLabel()
        End Sub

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

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the employer location.
        ''' </summary>
        Public Overridable Sub SetEmployerLocation()
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmployerLocation.Text = formattedValue
            Else
                Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
            End If

            If Me.EmployerLocation.Text Is Nothing OrElse Me.EmployerLocation.Text.Trim = "" Then
                Me.EmployerLocation.Text = "&nbsp;" 
            End If
        End Sub

        Public Overridable Sub SetEmployerLocationLabel()
        End Sub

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

        ''' <summary>
        ''' Same steps as SetDateLeft, applied to the employer name.
        ''' </summary>
        Public Overridable Sub SetEmployerName()
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmployerName.Text = formattedValue
            Else
                Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
            End If

            If Me.EmployerName.Text Is Nothing OrElse Me.EmployerName.Text.Trim = "" Then
                Me.EmployerName.Text = "&nbsp;" 
            End If
        End Sub

        Public Overridable Sub SetEmployerNameLabel()
        End Sub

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
        ''' Same steps as SetDateLeft, applied to the job title.
        ''' </summary>
        Public Overridable Sub SetJobTitle()
            

            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.JobTitleSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.JobTitle.Text = formattedValue
            Else
                Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
            End If

            If Me.JobTitle.Text Is Nothing OrElse Me.JobTitle.Text.Trim = "" Then
                Me.JobTitle.Text = "&nbsp;" 
            End If
        End Sub

        Public Overridable Sub SetJobTitleLabel()
        End Sub

#End Region
       
        ''' <summary>
        ''' Always replaces DataSource: a non-blank stored key fetches that record, while a missing
        ''' or blank key yields a new, empty record.
        ''' </summary>
        Public Overridable Sub LoadData() 
                
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New JobApplicationSystem.Business.EmploymentHistoryRecord()
            End If
            
        End Sub

        Public Overrides Sub DataBind()
            MyBase.DataBind()
            
            ' Session-held control values are cleared before the fields are filled again from the
            ' record.
            Me.ClearControlsFromSession()

            ' With no record, the Literals keep whatever text they already had, and IsNewRecord
            ' and RecordUniqueId are left unchanged.
            If Me.DataSource Is Nothing Then Exit Sub

                    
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
            

            ' A record counts as new until IsCreated reports it exists in storage; only then is
            ' its key saved, so that later LoadData and Delete calls target the same record.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
        
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

        End Sub

    End Class
  
End Namespace
