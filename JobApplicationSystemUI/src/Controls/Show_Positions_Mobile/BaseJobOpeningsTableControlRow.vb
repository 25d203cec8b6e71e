#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Positions_Mobile

#Region "Section 1: Do not modify this section."

Public Class BaseJobOpeningsTableControlRow
        Inherits BaseApplicationRecordControl

#End Region

#Region "Section 2: Do not modify this section."

    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Init
        
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load

        ' Setup the filter and search events.

        AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
        
    End Sub
    Private _PreviousUIData As New Hashtable

#Region " ActionsAndFormulas "
'USE THIS REGION TO DEFINE ACTIONS AND FORMULAS

#End Region

    Public Overridable Sub LoadData()
    
        ' A blank or missing key means an unsaved row. It gets an empty record, so binding shows
        ' column defaults.
        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            'Load the Data Source using the load function in the base class
                    
            'Access this data source later in your code using the DataSource property on the page.
            'Access dates in the DataSource using, for example, Me.DataSource.DepartureTime
            'The date will be formated as mm/dd/yyyy regardless of the user's preferences.
            'To display the date in the user's preferred format, use Me.DataSource.FormatDateTime("DepartureTime", 4)
                    
            'To customize, override this function in BaseJobOpeningsTableControlRow
            'and add code to this file: JobOpeningsTableControlRow.vb

            Me.DataSource = BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)

        Else
            'No UniqueId means we pass a new datasource to the page
            
            Me.DataSource = New JobApplicationSystem.Business.JobOpeningsRecord
        
        End If
    End Sub

    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to to the data.  This involves
        ' copying the data from the DataSource to these controls.  If your control contains other
        ' databound controls, you can call their DataBind methods here.
        ' Typically End Users will override this method with their own logic to populate the
        ' user interface controls.

        ' Call the base method.
        MyBase.DataBind()
        ' this returns the user interface controls to their default state
        Me.ClearControlsFromSession()
    
        ' If this record is null then bail.
        If Me.DataSource Is Nothing Then
        
            Return
        
        End If
        
        Me.SetDepartmentID()
        Me.SetExpirationDate()
        Me.SetOpenDate()
        Me.SetViewRowButton()
        
        ' Set IsNewRecord only after the fields are bound. It goes to ViewState, and on later
        ' postbacks Delete uses it to decide whether a stored record exists.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
                    
            If Me.DataSource.GetID() IsNot Nothing Then
                ' Refresh the key from a created record so LoadData and Delete on the next
                ' postback find the same row. The XML form is what KeyValue.XmlToKey parses back.
                Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
            End If
        End If
                
    End Sub

    Public Overridable Sub SetDepartmentID()

        ' Bind the data to the control.
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.DepartmentIDSpecified Then
                    
                    Dim v As String = ""

                    'only call FormatForDFKA if there is no lookup in the session 
                    
                    Dim isExpandable As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseJobOpeningsTable.DepartmentID)
                    
                    ' Show the foreign key's display text only when the column is an expandable
                    ' key and is set to display as text. Otherwise show the raw ID.
                    If isExpandable AndAlso BaseJobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                        v = BaseJobOpeningsTable.GetDFKA(Me.DataSource.DepartmentID.ToString(), BaseJobOpeningsTable.DepartmentID, Nothing)
                        ' Fall back to the column's own formatting when no display text is found.
                        If v Is Nothing Then
                            v = Me.DataSource.Format(BaseJobOpeningsTable.DepartmentID)
                        End If

                    Else
                        v = Me.DataSource.DepartmentID.ToString()
                        
                    End If

                    ' Encode before the regex so record text cannot inject markup. The only markup
                    ' added afterwards is the <wbr/> tags.
                    v = HttpUtility.HtmlEncode(v)
                    
                    If Not IsNothing(v) Then
                        ' Keep this test after the HtmlEncode call. The regex output contains
                        ' markup, so it must not be encoded again.
                        If v.IndexOf("<") < 0 OrElse v.IndexOf(">") < 0 Then
                            ' Runs after HtmlEncode, which turns every < and > into entities, so
                            ' this check always passes for an encoded value. The pattern keeps
                            ' comments, tags and entities whole and adds <wbr/> after each run of
                            ' them or after every 11 unbroken characters, letting long values wrap
                            ' on a narrow screen. Example: "ABCDEFGHIJKLM" becomes
                            ' "ABCDEFGHIJK<wbr/>LM", and "A&B", encoded to "A&amp;B", becomes
                            ' "A&amp;<wbr/>B".
                            v = Regex.Replace(v, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", 
                                        "$&<wbr/>")
                        End If
                    End If

            ' Set the Text property of the field control to the formatted value.
            Me.DepartmentID.Text = v
            
        Else
        
            ' With no record, or no value in this column, the cell shows the formatted column
            ' default instead.
            Me.DepartmentID.Text = BaseJobOpeningsTable.DepartmentID.Format(BaseJobOpeningsTable.DepartmentID.DefaultValue)
            
        End If
        
        ' Put a non-breaking space in an empty cell so the mobile row keeps its layout.
        If Me.DepartmentID.Text Is Nothing OrElse Me.DepartmentID.Text.Trim = "" Then
            Me.DepartmentID.Text = "&nbsp;"
        End If
        
    End Sub

        
    Public Overridable Sub SetExpirationDate()

        ' Bind the data to the control.
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ExpirationDateSpecified Then
                  
            Dim formattedValue As String
                
            formattedValue = Me.DataSource.Format(BaseJobOpeningsTable.ExpirationDate)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", 
                                      "$&<wbr/>")
                End If
            End If
            ' Set the Text property of the field control to the formatted value.
            Me.ExpirationDate.Text = formattedValue
            
        Else
        
            Me.ExpirationDate.Text = BaseJobOpeningsTable.ExpirationDate.Format(BaseJobOpeningsTable.ExpirationDate.DefaultValue)
            
        End If
        
        ' Put a non-breaking space in an empty cell so the row keeps its layout.
        If Me.ExpirationDate.Text Is Nothing OrElse Me.ExpirationDate.Text.Trim = "" Then
            Me.ExpirationDate.Text = "&nbsp;"
        End If
        
    End Sub
        
    Public Overridable Sub SetOpenDate()

        ' Bind the data to the control.
        If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.OpenDateSpecified Then
                  
            Dim formattedValue As String
                
            formattedValue = Me.DataSource.Format(BaseJobOpeningsTable.OpenDate)

            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", 
                                      "$&<wbr/>")
                End If
            End If
            ' Set the Text property of the field control to the formatted value.
            Me.OpenDate.Text = formattedValue
            
        Else
        
            Me.OpenDate.Text = BaseJobOpeningsTable.OpenDate.Format(BaseJobOpeningsTable.OpenDate.DefaultValue)
            
        End If
        
        ' Put a non-breaking space in an empty cell so the row keeps its layout.
        If Me.OpenDate.Text Is Nothing OrElse Me.OpenDate.Text.Trim = "" Then
            Me.OpenDate.Text = "&nbsp;"
        End If
        
    End Sub
        

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                                                          , ByVal format As String _
                                                          , ByVal variables As IDictionary(Of String, Object) _
                                                          , ByVal includeDS As Boolean _
                                                          , ByVal e As FormulaEvaluator) As String
        
            
        If e Is Nothing Then 
            e = New FormulaEvaluator()
        End If
        'Clear any variables from previous invocation.
        e.Variables.Clear
            
        'Add the variables to the evaluator
            
        If Not variables Is Nothing Then
            Dim myEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While myEnumerator.MoveNext
                e.Variables.Add(myEnumerator.Current.Key, myEnumerator.Current.Value)
            End While
        End If
            
            
            
        ' With no record passed in, the formula reads from this row's own record.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else 
            e.DataSource = dataSourceForEvaluate
        End If
            
        e.CallingControl = Me
            
        ' The include ds flag is here because if we pass the ds to the evaluator then variables are not picked up
        'in the formual.  For example $v1 in Grid1.CurrentRowIndex=$v1 would get the value of the TCR datasource
        'instead of the value stored in the variable v1.
        'However in the case of GetColumnValue or other methods that use reflection, the datasource and needs
        'to be added to the evaluator.
            
        Dim result As Object = e.Evaluate(formula)

        ' A Nothing result returns "" before SetVariableLookups runs, so variable lookups are not
        ' updated in that case.
        If result Is Nothing Then Return ""
        SetVariableLookups(variables, e)

        ' Apply the format only when the formula does not call Format( itself. An empty formula
        ' with a format still goes through FormatFormulaResult.
        If Not String.IsNullOrEmpty(format) _
        AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
            Return DataSource.FormatFormulaResult(result, format)
        Else
            Return result.ToString
        End If

    End Function
     
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                                                          , ByVal format As String _
                                                          , ByVal variables As IDictionary(Of String, Object) _
                                                          , ByVal includeDS As Boolean) As String

        return  EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                                                          , ByVal format As String _
                                                          , ByVal variables As IDictionary(Of String, Object)) As String

        return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, true, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                                                          , ByVal format As String) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing)
        
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                                                          , ByVal variables As IDictionary(Of String, Object) _
                                                          , ByVal e As FormulaEvaluator) As String

        return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, true, e)

    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing)
        
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String _
                                                          , ByVal includeDS As Boolean) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String

        Return EvaluateFormula(formula, Nothing, Nothing)
        
    End Function    

    Public Overridable Sub RegisterPostback()

        ' Register the Postback event handler.


    End Sub

    ''' <summary>
    ''' The order matters. Load the record, attach it to the parent position, validate, copy UI
    ''' values, and only then save.
    ''' </summary>
    Public Overridable Sub SaveData()

        'Make sure we've done a query on the data source to load the record into the data source object.
        Me.LoadData()
        
        'Load parent record: 
                        
        Dim parentControl As PositionsRecordControl = _
                CType(Me.Page.FindControlRecursively("PositionsRecordControl"), _
                        PositionsRecordControl)
                        
        ' The parent is looked up by ID anywhere on the page. If its record has not been loaded
        ' yet on this request, load it now so its ID0 can be read.
        If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
            parentControl.LoadData()
            
        End If
            
        ' A job opening must belong to a position. Saving stops with a localized error if no
        ' parent record can be found.
        If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
            Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem" ))
        End If
        ' Set the parent link before the change check, so it is part of the values that are saved.
        Me.DataSource.JobPosition = parentControl.DataSource.ID0
  
        ' Validate the data before saving
        Me.Validate()
    
        ' Each field getter is empty here, so nothing is copied back from the UI. The record keeps
        ' the values loaded from storage plus JobPosition.
        Me.GetUIData()
        
        ' Save only when some value differs. The enclosing table is flagged to reload only after
        ' an actual save. This row is flagged either way.
        If Me.DataSource.IsAnyValueChanged Then
        
            Me.DataSource.Save()
            ' The row must sit inside a JobOpeningsTableControl. Otherwise this cast yields
            ' Nothing and setting the flag fails.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
        End If
        
        'Setting the DataChanged to True results in the page being refreshed with
        'the most recent data from the database.  This happens in PreRender event
        'based on the current sort, search and filter criteria.
    
        Me.DataChanged = True
        Me.ResetData = True
    
  
    End Sub
        
    Public Overridable Sub GetUIData()
        
    
        Me.GetDepartmentID()            
        Me.GetExpirationDate()            
        Me.GetOpenDate()            
    End Sub

    Public Overridable Sub GetDepartmentID()

    End Sub
  
    Public Overridable Sub GetExpirationDate()

    End Sub
  
    Public Overridable Sub GetOpenDate()

    End Sub
  
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
      
        ' CreateWhereClause() Message
        ' This function is called by the LoadData method to construct the WHERE clause.
        ' Build the WHERE clause and return it to the calling method.
        'Override this method in your own class to customize the clause.
        'Examples are found in the Project Documentation under "Where Clause".
        
        Return Nothing

    End Function
  
    Public Overridable Sub Validate()
    
        ' Write your own validation here.
        ' When you override this function in your customized class, 
        ' you may want to call this base function so that the 
        ' declarative validation will be processed to validate the data.
        
    End Sub

    Public Overridable Sub Delete()
      
    
        ' If a record is not in the context it cannot be deleted
        If Me.IsNewRecord Then
            Return
        End If
        
        
        ' RecordUniqueId holds the key in the XML form written by DataBind.
        Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey( Me.RecordUniqueId)       
        
        ' Delete the record.
        BaseJobOpeningsTable.DeleteRecord(pk)
                        
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True

        
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.PreRender
        
        ' PreRender Message
        ' Loads reference records.  Applies changes to UI.  Checks for new DataChanged, ResetData or PageIndexChanged event.
        
        Try
            BaseClasses.Utils.DbUtils.StartTransaction

            Me.RegisterPostback()
                        
            ' Skip reloading when an error is on the page, so the user's values and the error
            ' message stay visible. Otherwise reload after a refresh or a data change.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Reload the page if needed
                Me.LoadData()
                Me.DataBind()
            End If
        
            
        Catch ex As Exception
            ' Errors here are shown as a browser alert instead of failing the request. The Finally
            ' block always closes the transaction.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction
        End Try
    End Sub
  
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()

  
    End Sub
  
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

  
    End Sub
  
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
  
        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            ' The stored value is written by SaveViewState as Boolean.ToString ("True"/"False"),
            ' so Parse accepts it. A missing or blank value leaves the current setting unchanged.
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    
  
    End Sub
  
    Protected Overrides Function SaveViewState() As Object
    
  
        ' These values are written before the base call so they are included in the state it
        ' returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
    
        Return MyBase.SaveViewState()
  
    End Function
    
    ' event handler for ImageButton
    Public Overridable Sub SetViewRowButton()
    End Sub
    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
        ' IsValid indicates whether the Form passes all validation rules.
        ' Control-level validation messages are displayed next to each control.
        ' Form-level validation messages are displayed in the ValidationSummary.
        ' You can expand the ValidationSummary on your page to display your own 
        ' custom messages or display them as a MessageBox.
        ' Example:
        ' Me.ValidationSummary.ShowMessageBox = true
        ' Me.ValidationSummary.HeaderText = "Please fix these errors:"
    
        Dim url As String =  "../JobOpenings/Show-JobOpenings-Mobile.aspx?JobOpenings={PK}" 
        ' RedirectStyle is passed on to the detail page unchanged when the current request carries
        ' one.
        If Not Page.Request("RedirectStyle") = "" Then
            url &= "&RedirectStyle=" & Page.Request("RedirectStyle")
        End If
        
        Dim shouldRedirect As Boolean = true
        Try
            BaseClasses.Utils.DbUtils.StartTransaction 
            ' This replaces {PK} with this row's key. The row's own expansion runs first, then the
            ' page's.
            url = Me.ModifyRedirectURL(url, "",True)
            url = Page.ModifyRedirectUrl(url, "",True)

        Catch ex As Exception
            ' If the URL cannot be built, the transaction is rolled back, the page is marked in
            ' error and the redirect is skipped.
            Page.RollBackTransaction(sender)
            shouldRedirect = false
            Page.ErrorOnPage = True
    
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction
        End Try
        If shouldRedirect Then
            ' Set this before Redirect, because Response.Redirect ends the response by default and
            ' no code after it runs.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If
    End Sub


    Public Overridable Property PreviousUIData() As Hashtable
    
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            _PreviousUIData = value
        End Set
    
    End Property

        
  ' To customize, override this method in JobOpeningsTableControlRow.
  Public Property RecordUniqueId() As String
      Get
          ' Kept in ViewState so the row's key survives postbacks. Nothing until DataBind or a
          ' caller sets it.
          Return CType(Me.ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
      End Get
      Set(ByVal value As String)
          Me.ViewState("BaseJobOpeningsTableControlRow_Rec") = value
      End Set
  End Property

  ' To customize, override this method in JobOpeningsTableControlRow.
  Public Shadows Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
      Get
          ' A typed view over the base record field. A record of another type stored there makes
          ' this cast fail.
          Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
      End Get
      Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
          Me._DataSource = value
      End Set
  End Property
    
#End Region

#Region "Section 3: You may modify this section."
  ' You can modify the protected section.
  ' To customize, override this method in JobOpeningsTableControlRow.
  Public Overridable Property CheckSum() As String
     Get
        Return Me._checkSum
     End Get
     Set(ByVal value As String)
         Me._checkSum = value
     End Set
  End Property
  Private _checkSum As String
    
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
    
    
  ' To customize, override this method in JobOpeningsTableControlRow.
  Public ReadOnly Property DepartmentID() As System.Web.UI.WebControls.Label
      Get
            ' Looked up in the control tree on every access. Returns Nothing if the markup has no
            ' control with this ID.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"), System.Web.UI.WebControls.Label)
        End Get
  End Property

  ' To customize, override this method in JobOpeningsTableControlRow.
  Public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.Literal
      Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), System.Web.UI.WebControls.Literal)
        End Get
  End Property

  ' To customize, override this method in JobOpeningsTableControlRow.
  Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.Literal
      Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), System.Web.UI.WebControls.Literal)
        End Get
  End Property

  ' To customize, override this method in JobOpeningsTableControlRow.
  Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
      Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
        End Get
  End Property

  ' To customize, override this method in JobOpeningsTableControlRow.
  Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
      Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
  End Property

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    ' The ModifyRedirectUrl is applied when a redirect URL is processed, either when a link is clicked or when a redirect occurs through code (e.g. confirmation after record save).
    ' It provides a mechanism to modify the URL before it is sent to the browser.
    ' For example, it is often used to add the parent record's identifier to the URL for Master-Detail relationships
    ' This is an advanced topic and should only be used if you fully understand the Master-Detail design pattern
    ' The EvaluateExpressions method is what processes any expressions in the URL.
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function 
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    Dim rec As JobOpeningsRecord = Nothing
    Try
              rec = Me.GetRecord
        
          Catch ex As Exception
          End Try
      ' A record that cannot be read only matters when the URL has an expression to fill. Errors
      ' from GetRecord are ignored, and a URL without "{" passes through with no record.
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
    Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function 

  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Dim rec As JobOpeningsRecord = Nothing
    Try
              rec = Me.GetRecord
        
          Catch ex As Exception
          End Try
    ' Same rule as the three-argument overload. A missing record is fatal only when the URL
    ' contains "{".
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    ' includeSession is forwarded as the final argument only when it is False.
    If includeSession Then
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function

  ''' <summary>
  ''' Uses the record already loaded if there is one. Otherwise it fetches by key, or returns
  ''' Nothing when no key is stored.
  ''' </summary>
  Public Overridable Function GetRecord() As JobOpeningsRecord
      If Not Me.DataSource Is Nothing Then 
        Return CType(Me.DataSource, JobOpeningsRecord)
      Else
        ' Unlike LoadData, a blank but non-Nothing key is still passed to GetRecord.
        If Me.RecordUniqueId Is Nothing Then
          Return Nothing
        Else
          Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
        End If
      End If
      
  End Function
    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            ' This row must be hosted on a BaseApplicationPage. Any other page type makes this
            ' cast fail.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

End Class
    
End Namespace
