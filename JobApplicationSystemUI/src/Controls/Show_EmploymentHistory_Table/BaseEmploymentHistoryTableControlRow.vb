' Renders one employment-history record as a row inside an EmploymentHistoryTableControl and
' handles the row's delete, edit-popup and applicant-link actions. The row finds its record
' through RecordUniqueId, which holds the key's XML string in view state. LoadData fetches the
' record into DataSource, and DataBind fills the Literal and LinkButton controls through the
' overridable Set methods. PreRender repeats that LoadData/DataBind pair whenever the page is a
' refresh or the row was flagged DataChanged or ResetData. Delete and SaveData also flag the
' parent table control so it reloads. Redirect URLs hold brace placeholders that ModifyRedirectUrl
' and EvaluateExpressions fill from the current record.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region


Namespace Controls.Show_EmploymentHistory_Table


Public Class BaseEmploymentHistoryTableControlRow
        Inherits BaseApplicationRecordControl
#Region "Section 1: Protected variables. These can be accessed using the public properties."

''' <summary>
''' Wraps this row's EvaluateFormula in the DataSource.EvaluateFormulaDelegate type. Because the
''' field initializer runs during construction, the delegate exists before Init, and since
''' EvaluateFormula is Overridable, the delegate dispatches to an override in a derived class.
''' </summary>
Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#End Region

    
#Region "Section 2: Do not modify this section."
    
    Public Sub New()
        MyBase.New()
        
    End Sub
    
#End Region

    
#Region "Section 3: Do not modify this section."
    ''' <summary>
    ''' Backing store for PreviousUIData. It starts as an empty Hashtable per instance, so readers
    ''' see Nothing only if a caller assigns it.
    ''' </summary>
    Private _PreviousUIData As Hashtable = New Hashtable
    ''' <summary>
    ''' Backing store for CheckSum, carried across postbacks by SaveViewState and LoadViewState.
    ''' </summary>
    Private _checkSum As String
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    
    End Sub
    
    ''' <summary>
    ''' Handlers are attached on every Load because AddHandler wiring is not kept between requests,
    ''' and ASP.NET raises postback Click events after Load. The delete button's onClick returns the
    ''' browser confirm result, so choosing Cancel stops the postback and DeleteRowButton_Click
    ''' never runs.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' To customize, override this method in EmploymentHistoryTableControlRow.

        DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" + Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") + """));")
        AddHandler DeleteRowButton.Click, AddressOf DeleteRowButton_Click
        
        AddHandler EditRowButton.Click, AddressOf EditRowButton_Click
        AddHandler Me.ApplicantID.Click, AddressOf ApplicantID_Click
        
    
    End Sub
    
    
    ''' <summary>
    ''' A non-blank RecordUniqueId is the key string that DataBind stored with ToXmlString, so the
    ''' same record is fetched again on each postback. A whitespace-only id counts as blank because
    ''' of Trim, and the row then gets a fresh EmploymentHistoryRecord.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Read data from database. Returns an EmploymentHistory object containing the data that was read.
        ' To add any additional functionality, make changes in EmploymentHistoryTableControlRow.LoadData.

         If Not (Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
            Me.DataSource = EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        Me.DataSource = New EmploymentHistoryRecord()
        
        
    End Sub
    
    ''' <summary>
    ''' The order matters: the base binding runs first, then session-saved control values are
    ''' cleared, then the fields are filled, and only afterwards are the new-record status and the
    ''' key recorded from the record.
    ''' </summary>
    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from a record that are stored in the EmploymentHistory.DataSource.
        ' To customize the binding of the data, override this method in EmploymentHistoryTableControlRow, 
        ' or override any of the "Set" methods called in the DataBind method.

        MyBase.DataBind()

        ' This runs before the Nothing check, so stale session values are cleared even when no
        ' record is bound.
        ClearControlsFromSession()

        ' With no record, the controls, IsNewRecord and RecordUniqueId all keep whatever they held
        ' before.
        If Me.DataSource Is Nothing Then Return

        ' Each setter is Overridable. The value setters fill the row's display controls, while the
        ' Label setters are empty hooks in this class.
        Me.SetApplicantID()
        Me.SetApplicantIDLabel()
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
        Me.SetDeleteRowButton()
        Me.SetEditRowButton()

        ' IsNewRecord stays True unless the record reports IsCreated. Delete relies on this flag
        ' to return early for a row that has no stored key.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
           Me.IsNewRecord = False
           
           If Not Me.DataSource.GetID Is Nothing Then
              ' The key is kept as XML in view state so that LoadData, GetRecord and Delete
              ' (through KeyValue.XmlToKey) can rebuild it on a later postback.
              Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
           End If
        End If
        Dim includeColumn As Boolean = False
        
    End Sub

    ''' <summary>
    ''' For an expandable foreign key with IsApplyDisplayAs set, the text comes from
    ''' EmploymentHistoryTable.GetDFKA, and the column's Format is used when that returns Nothing.
    ''' Otherwise the raw ApplicantID value is shown.
    ''' </summary>
    Public Overridable Sub SetApplicantID()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicantIDSpecified Then
            
            Dim expandable As Boolean
            Dim txt As String = ""
            expandable = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey( EmploymentHistoryTable.ApplicantID )
            
            If expandable AndAlso EmploymentHistoryTable.ApplicantID.IsApplyDisplayAs Then
                txt = EmploymentHistoryTable.GetDFKA(Me.DataSource.ApplicantID.ToString(), EmploymentHistoryTable.ApplicantID, Nothing)
				If txt Is Nothing Then
                    txt = Me.DataSource.Format(EmploymentHistoryTable.ApplicantID)
				End If
            Else
                txt = Me.DataSource.ApplicantID.ToString()
            End If
            
            ' The link text is HTML-encoded. The tooltip strips "<wbr/>" markers from the
            ' unencoded text, so "A<wbr/>B" becomes "Go to AB".
            Me.ApplicantID.Text = HttpUtility.HtmlEncode(txt)
            Me.ApplicantID.ToolTip = "Go to " + txt.Replace("<wbr/>","")
        Else
            ' Without a specified value, the column's default is formatted and assigned without
            ' encoding, and this setter has no "&nbsp;" fallback.
            Me.ApplicantID.Text = EmploymentHistoryTable.ApplicantID.Format(EmploymentHistoryTable.ApplicantID.DefaultValue)
        End If
    End Sub

    ''' <summary>
    ''' The record's own column formatting is applied first, then HTML-encoding, because a Literal
    ''' writes its Text into the page as-is.
    ''' </summary>
    Public Overridable Sub SetDateLeft()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateLeftSpecified Then
            
            Dim txt As String
            txt = Me.DataSource.Format(EmploymentHistoryTable.DateLeft)
            txt = HttpUtility.HtmlEncode(txt)
            
            Me.DateLeft.Text = txt
        Else
            ' The default value is formatted by the column definition and assigned without
            ' HTML-encoding.
            Me.DateLeft.Text = EmploymentHistoryTable.DateLeft.Format(EmploymentHistoryTable.DateLeft.DefaultValue)
        End If

        ' An empty or blank result becomes "&nbsp;" so the table cell still renders. It is set
        ' after encoding, so it is not escaped.
        If Me.DateLeft.Text Is Nothing OrElse Me.DateLeft.Text.Trim() = "" Then
            Me.DateLeft.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Same steps as SetDateLeft, applied to the DateStarted column and control.
    ''' </summary>
    Public Overridable Sub SetDateStarted()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateStartedSpecified Then
            
            Dim txt As String
            txt = Me.DataSource.Format(EmploymentHistoryTable.DateStarted)
            txt = HttpUtility.HtmlEncode(txt)
            
            Me.DateStarted.Text = txt
        Else
            Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
        End If

        ' A blank result becomes a non-breaking space, assigned after any encoding so it is
        ' written literally.
        If Me.DateStarted.Text Is Nothing OrElse Me.DateStarted.Text.Trim() = "" Then
            Me.DateStarted.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Formats, encodes and assigns EmployerLocation, falling back to the column default and then
    ''' to "&amp;nbsp;" when the result is blank.
    ''' </summary>
    Public Overridable Sub SetEmployerLocation()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
            
            Dim txt As String
            txt = Me.DataSource.Format(EmploymentHistoryTable.EmployerLocation)
            txt = HttpUtility.HtmlEncode(txt)
            
            Me.EmployerLocation.Text = txt
        Else
            Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
        End If

        If Me.EmployerLocation.Text Is Nothing OrElse Me.EmployerLocation.Text.Trim() = "" Then
            Me.EmployerLocation.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Formats, encodes and assigns EmployerName, falling back to the column default and then to
    ''' "&amp;nbsp;" when the result is blank.
    ''' </summary>
    Public Overridable Sub SetEmployerName()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
            
            Dim txt As String
            txt = Me.DataSource.Format(EmploymentHistoryTable.EmployerName)
            txt = HttpUtility.HtmlEncode(txt)
            
            Me.EmployerName.Text = txt
        Else
            Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
        End If

        If Me.EmployerName.Text Is Nothing OrElse Me.EmployerName.Text.Trim() = "" Then
            Me.EmployerName.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' Formats, encodes and assigns JobTitle, falling back to the column default and then to
    ''' "&amp;nbsp;" when the result is blank.
    ''' </summary>
    Public Overridable Sub SetJobTitle()
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobTitleSpecified Then
            
            Dim txt As String
            txt = Me.DataSource.Format(EmploymentHistoryTable.JobTitle)
            txt = HttpUtility.HtmlEncode(txt)
            
            Me.JobTitle.Text = txt
        Else
            Me.JobTitle.Text = EmploymentHistoryTable.JobTitle.Format(EmploymentHistoryTable.JobTitle.DefaultValue)
        End If

        If Me.JobTitle.Text Is Nothing OrElse Me.JobTitle.Text.Trim() = "" Then
            Me.JobTitle.Text = "&nbsp;"
        End If
    End Sub


    ''' <summary>
    ''' These empty label hooks are called on every DataBind, so an override can set the label
    ''' controls each time the row binds.
    ''' </summary>
    Public Overridable Sub SetApplicantIDLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub

    Public Overridable Sub SetDateLeftLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub

    Public Overridable Sub SetDateStartedLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub

    Public Overridable Sub SetEmployerLocationLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub

    Public Overridable Sub SetEmployerNameLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub

    Public Overridable Sub SetJobTitleLabel()
        ' To customize, override this method in EmploymentHistoryTableControlRow.
    End Sub


    
    ''' <summary>
    ''' Every other overload forwards here. The method reuses the given evaluator or creates one
    ''' bound to this row, replaces its variables, picks the record and evaluates the formula. A
    ''' Nothing result yields "". The format argument applies only when the formula does not call
    ''' Format( itself: with format "N2" and formula "=X", the result goes through
    ''' BaseFormulaUtils.Format, but with a formula containing "Format(" the result's ToString is
    ''' returned and "N2" is ignored.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Me)
        End If
        ' Clearing first means a reused evaluator never carries variables from an earlier call,
        ' and the Add calls cannot collide with leftover keys.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each variable As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(variable.Key, variable.Value)
            Next
        End If

        ' Passing Nothing makes the formula run against this row's DataSource, which is itself
        ' Nothing until LoadData has run.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me

        ' Excel won't show string conversion for numbers if number is nothing
        ' This is to overcome this issue.
        Dim result As Object = e.Evaluate(formula)
        ' A Nothing result returns "" before any format is applied.
        If result Is Nothing Then
            Return ""
        End If

        ' IndexOf here is case-sensitive, so only the exact text "Format(" suppresses the format
        ' argument.
        If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return BaseFormulaUtils.Format(result, format)
        End If


        Return result.ToString()
    End Function

    ''' <summary>
    ''' The shorter overloads fill the omitted arguments with Nothing and set includeDS to True,
    ''' except where the caller supplies includeDS.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function
    ''' <summary>
    ''' This overload passes Nothing for format, so the evaluator's result is returned through
    ''' ToString with no formatting.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
''' <summary>
''' Empty hook, called inside the transaction that PreRender opens.
''' </summary>
Public Overridable Sub RegisterPostback()
    ' To customize, override this method in EmploymentHistoryTableControlRow.

  End Sub
    
  ''' <summary>
  ''' Reloads the record, runs Validate, and copies UI values in through GetUIData. The record is
  ''' saved only when a value changed, and the parent table is flagged to reload only in that case.
  ''' The row's own DataChanged and ResetData are set every time, so its PreRender always rebinds
  ''' afterwards.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' To customize, override this method in EmploymentHistoryTableControlRow.

        LoadData()
        ' Validate and every Get method are empty in this class, so UI values reach the record
        ' only through overrides.
        Validate()
        GetUIData()

        If DataSource.IsAnyValueChanged Then
           
           DataSource.Save()
           CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
           CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
        End If
        
        DataChanged = True
        ResetData = True
        
  End Sub

  ''' <summary>
  ''' Calls the per-column Get hooks in a fixed order, which an override of GetUIData can change.
  ''' </summary>
  Public Overridable Sub GetUIData()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    
    GetApplicantID()
    GetDateLeft()
    GetDateStarted()
    GetEmployerLocation()
    GetEmployerName()
    GetJobTitle()
    
  End Sub
  
  Public Overridable Sub GetApplicantID()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub

  Public Overridable Sub GetDateLeft()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub

  Public Overridable Sub GetDateStarted()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub

  Public Overridable Sub GetEmployerLocation()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub

  Public Overridable Sub GetEmployerName()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub

  Public Overridable Sub GetJobTitle()
    ' To customize, override this method in EmploymentHistoryTableControlRow.
    

  End Sub


      
  ''' <summary>
  ''' Returns Nothing here, so the row applies no filter unless this method is overridden.
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    ' To customize, override this method in EmploymentHistoryTableControlRow.

    Dim includeColumn As Boolean = False
    Return Nothing
  End Function


  Public Overridable Sub Validate()
      ' To customize, override this method in EmploymentHistoryTableControlRow.
    
  End Sub

  ''' <summary>
  ''' A new record has no stored key, so nothing is deleted for it. Otherwise the key is rebuilt
  ''' from RecordUniqueId's XML, the record is deleted, and the parent table is flagged to reload.
  ''' The row's own flags are not changed.
  ''' </summary>
  Public Overridable Sub Delete()
    ' To customize, override this method in EmploymentHistoryTableControlRow.

        If Me.IsNewRecord() Then
            Return
        End If

        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        
        EmploymentHistoryTable.DeleteRecord(pkValue)

        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
        
  End Sub
  
    ''' <summary>
    ''' The reload and rebind run inside a database transaction that EndTransaction always closes.
    ''' Any exception is shown as a browser alert instead of propagating. When ErrorOnPage is set,
    ''' the row is not reloaded, so its controls keep their current values.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The PreRender event is raised immediately before a control's messages are rendered.
        ' At this point, all data-binding, loading (including the Page_Load event), and more have been done.  
    
        
        Try
           DbUtils.StartTransaction
           
           RegisterPostback()
           
           If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
           LoadData()
           DataBind()
           End If

 			Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub

    ''' <summary>
    ''' Adds nothing to the base behaviour. Row-specific values go in an override.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
        
        ' To save control-related values not handled bysessionstate, override this method in EmploymentHistoryTableControlRow
        
        
        End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
        
        ' To clear control-related values not handled by sessionstate, override this method in EmploymentHistoryTableControlRow
        
        
        End Sub

    ''' <summary>
    ''' Restores the IsNewRecord and CheckSum strings written by SaveViewState. A missing or blank
    ''' entry leaves the current value in place. Boolean.Parse accepts the "True" and "False" text
    ''' produced by ToString.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        ' Load view state for pagestate
        Dim isNewRecordState As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordState IsNot Nothing AndAlso isNewRecordState.Trim <> "" Then
              Me.IsNewRecord = Boolean.Parse(isNewRecordState)
        End If
        Dim checkSumState As String = CType(ViewState("CheckSum"), String)
        If checkSumState IsNot Nothing AndAlso checkSumState.Trim <> "" Then
              Me.CheckSum = checkSumState
        End If
        
        
    End Sub

    ''' <summary>
    ''' The entries are written into ViewState before the base call, because the base SaveViewState
    ''' captures the ViewState bag and would miss anything added later.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ' Save view state for pagestate

        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState
        
        
    End Function
#End Region

    
#Region "Section 4: You may modify this section to add any button handler code that you may need."

    
' Based on the current record, this method figures out what needs to be done to delete the record.
Public Overridable Sub SetDeleteRowButton()
    
End Sub
    
    
    
    ' Based on the current record, this method figures out what needs to be done to render the DrilldownActionColumn.
Public Overridable Sub SetEditRowButton()
    ' Builds the edit-page URL and makes the button open it as a popup on the client.
    try 

            
            Dim js As String
            Dim url As String
            ' The {EmploymentHistoryTableControlRow:PK} placeholder is filled from this row's
            ' record by ModifyRedirectUrl with encryption on, and the page then applies its own
            ' ModifyRedirectUrl to the result.
            url = "../EmploymentHistory/Edit-EmploymentHistory.aspx?EmploymentHistory={EmploymentHistoryTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
			url = ModifyRedirectUrl(url, "",true)
			url = Page.ModifyRedirectUrl(url, "",true)            

            ' Both values are encrypted. Target names, by client ID, the parent table's
            ' postback-tracker control, which is the same element handed to initializePopupPage2
            ' below.
            url = url & "&RedirectStyle=" + Page.Encrypt("Popup",True) + "&Target=" + Page.Encrypt(FindControlRecursively(GetParentTableControl(),"EmploymentHistoryTableControl_PostbackTracker").ClientID, True)

                        js = ""
            js = "initializePopupPage2(document.getElementById('" + FindControlRecursively(GetParentTableControl(),"EmploymentHistoryTableControl_PostbackTracker").ClientID + "'), '" +url + "', true, event);"

            ' Appending "return false;" keeps the browser from submitting the form, so the popup
            ' opens without a postback.
            Me.EditRowButton.Attributes("onClick") = js + "return false;"
        catch 
        End try
    End Sub
    ''' <summary>
    ''' Deletes the row inside a transaction, and only when Page.IsPageRefresh is False. On failure,
    ''' the transaction is rolled back, ErrorOnPage is set and the message is shown as an alert.
    ''' EndTransaction runs in every case.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
             
        
        Try
            DbUtils.StartTransaction()

            If Not Page.IsPageRefresh Then

                    
                    Delete()
                    
            End If
            
            Page.CommitTransaction(sender)

            
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            ' Setting ErrorOnPage makes this row's PreRender skip LoadData and DataBind for the
            ' rest of the request.
            Page.ErrorOnPage = True

            
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub    
    ''' <summary>
    ''' The server-side counterpart of the client popup set up in SetEditRowButton. It forwards any
    ''' incoming RedirectStyle and evaluates the URL placeholders inside a transaction. Only when
    ''' that succeeds does it register a startup script that opens the edit page as a popup.
    ''' </summary>
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
             Dim url As String
        url = "../EmploymentHistory/Edit-EmploymentHistory.aspx?EmploymentHistory={EmploymentHistoryTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
        If Me.Page.Request("RedirectStyle") <> "" Then
          url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End if

		
        ' This becomes False only in the Catch block, so an evaluation error suppresses the popup.
        Dim shouldRedirect As Boolean = true
        
        Dim errMsg As String = ""
        
        Try 
            DbUtils.StartTransaction
            
            	url = ModifyRedirectUrl(url, "",true)
			      url = Page.ModifyRedirectUrl(url, "",true)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = False
            Page.ErrorOnPage = True

            
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
        Finally
            DbUtils.EndTransaction
        End Try
        
        If shouldRedirect Then
          Me.Page.ShouldSaveControlsToSession = True
          
           
            url = url & "&RedirectStyle=" + Page.Encrypt("Popup",True) + "&Target=" + Page.Encrypt(FindControlRecursively(GetParentTableControl(),"EmploymentHistoryTableControl_PostbackTracker").ClientID, True)

           dim js as String
            ' The URL is JavaScript-string-encoded because it sits inside a single-quoted literal
            ' in the generated script.
            js = "initializePopupPage2(document.getElementById('" + FindControlRecursively(GetParentTableControl(),"EmploymentHistoryTableControl_PostbackTracker").ClientID + "'), '" + HttpUtility.JavaScriptStringEncode(url) + "', true, event);" 
            ' ScriptManager ignores a second registration with the same type and key in one
            ' response, so at most one such script is emitted per response.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "EditRowButton_Click", js, true)
        End If
    End Sub    
    ''' <summary>
    ''' Navigates to the applications page for the applicant on this row. The
    ''' FK:ApplicationsEmploymentHistory placeholder is filled from the current record inside a
    ''' transaction, and an error there cancels the redirect and shows an alert.
    ''' </summary>
    Public Overridable Sub ApplicantID_Click(ByVal sender As Object, ByVal args As System.EventArgs)
             
        Dim url As String
        url = "../Applications/Show-Applications.aspx?Applications={EmploymentHistoryTableControlRow:FK:ApplicationsEmploymentHistory}"
        If Me.Page.Request("RedirectStyle") <> "" Then
          url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If		
        Dim shouldRedirect As Boolean = True
        
        Dim errMsg As String = ""
        
        Try
            DbUtils.StartTransaction
            url = ModifyRedirectURL(url, "", True)

            
			      url = Page.ModifyRedirectUrl(url, "",true)
        Catch ex As Exception
            Page.RollBackTransaction(sender)
            shouldRedirect = False
            Page.ErrorOnPage = True

            
        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
        Finally
            DbUtils.EndTransaction
        End Try
        If shouldRedirect Then
           Page.ShouldSaveControlsToSession = True
           

            ' Response.Redirect(url) ends the response with a ThreadAbortException. Because the
            ' call sits outside the Try, the Catch above cannot intercept it.
            Me.Page.Response.Redirect(url)

           
        End If
    End Sub    
#End Region

  
#Region "Section 5: Do not modify this section."

    Public Overridable Property PreviousUIData() As Hashtable 
        Get 
            Return Me._PreviousUIData
        End Get 
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in ViewState under a class-specific key, so it survives postbacks. It is Nothing
    ''' until DataBind or a caller sets it.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseEmploymentHistoryTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
        
            ViewState("BaseEmploymentHistoryTableControlRow_Rec") = value
        End Set
    End Property

    ''' <summary>
    ''' Gives a typed view of the base class's _DataSource. CType throws InvalidCastException if
    ''' that field holds a record of another type.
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
    ''' Kept in view state through SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property


    ' Controls

    Private _TotalPages As Integer
    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields with no view-state backing, so
    ''' they reset to their defaults on each request.
    ''' </summary>
    Public Property TotalPages As Integer
    Get
        Return Me._TotalPages 
    End Get
    Set(ByVal value As Integer)
        Me._TotalPages = value
    End Set
End Property

Private _PageIndex As Integer
Public Property PageIndex As Integer
    Get
        Return Me._PageIndex
    End Get
    Set(ByVal value As Integer)
        Me._PageIndex = value
    End Set
End Property

Private _DisplayLastPage As Boolean
Public Property DisplayLastPage As Boolean
    Get
        Return Me._DisplayLastPage
    End Get
    Set(ByVal value As Boolean)
        Me._DisplayLastPage = value
    End Set
End Property


    ''' <summary>
    ''' Each access searches the control tree again through FindControlRecursively, so every read of
    ''' this property in a setter repeats the search.
    ''' </summary>
    Public ReadOnly Property ApplicantID() As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property ApplicantIDLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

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

    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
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
    ''' Evaluates the URL's placeholders through the page, passing this row as the context.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    ''' <summary>
    ''' Routes to this row's own EvaluateExpressions, which decides whether session values are
    ''' included.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    ''' <summary>
    ''' Any failure in GetRecord is swallowed, leaving rec as Nothing. An error is raised only if
    ''' the URL has a "{" placeholder that would need the record: "../x.aspx?a=1" passes with no
    ''' record, while a URL containing "{EmploymentHistoryTableControlRow:PK}" throws the localized
    ''' message.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As EmploymentHistoryRecord  = Nothing
        Try 
            rec = Me.GetRecord()
        Catch 
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As EmploymentHistoryRecord  = Nothing
        Try 
            rec = Me.GetRecord()
        Catch 
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        ' When includeSession is True, the four-argument base overload is used. Otherwise, the
        ' five-argument overload is called with False.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
        End If
    End Function
    
    
    
    ''' <summary>
    ''' A bound DataSource is preferred. Otherwise, a non-Nothing RecordUniqueId is fetched from the
    ''' table, and unlike LoadData, a blank id is not filtered out here. With neither available, a
    ''' localized exception is thrown.
    ''' </summary>
    Public Overridable Function GetRecord() As EmploymentHistoryRecord
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        
        If Me.RecordUniqueId IsNot Nothing Then
            Return EmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        'Localization
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function
    
    ''' <summary>
    ''' Gives a typed view of the hosting page. CType throws if the page does not derive from
    ''' BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() as BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

  
End Class

End Namespace
