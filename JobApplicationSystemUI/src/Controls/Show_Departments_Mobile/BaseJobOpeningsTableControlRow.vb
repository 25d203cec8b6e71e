' Shows one job opening as a row in a mobile department view and sends the user to that opening's
' detail page when its view button is clicked. Load attaches the click handler. PreRender, inside
' a database transaction, calls LoadData and then DataBind when the page was refreshed or the
' row's change flags are set. LoadData reloads the record from RecordUniqueId, which is kept in
' ViewState, and DataBind writes that key back once the record exists. SaveData and Delete change
' the JobOpenings table and then flag both this row and the enclosing JobOpeningsTableControl so
' they are rebound.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports BaseClasses.Web.UI.WebControls
Imports System.ComponentModel
Imports BaseClasses.Data
Imports System.Text.RegularExpressions
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses
Imports System.Data.SqlClient
Imports JobApplicationSystem.Business
Imports BaseClasses.Utils
Imports System.Web.UI.HtmlControls

Namespace Controls.Show_Departments_Mobile

  Public Class BaseJobOpeningsTableControlRow
          Inherits BaseApplicationRecordControl
  
    ''' <summary>
    ''' Exposes this row's EvaluateFormula as a BaseClasses data-source delegate, so the formula
    ''' overloads below can be handed on as a callback.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

    Private _PreviousUIData As New System.Collections.Hashtable()
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
      Get
        Return _PreviousUIData
      End Get
      Set(ByVal value As System.Collections.Hashtable)
        _previousUIData = value
      End Set
    End Property
    
    ''' <summary>
    ''' Holds the primary key as an XML string in ViewState so it survives postbacks. LoadData reads
    ''' it to reload the record, DataBind sets it, Delete parses it back into a KeyValue and
    ''' GetRecord falls back to it.
    ''' </summary>
    Public Property RecordUniqueId() As String
      Get
        Return CType(Me.ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
      End Get
      Set(ByVal value As String)
        Me.ViewState("BaseJobOpeningsTableControlRow_Rec") = value
      End Set
    End Property
  
    ''' <summary>
    ''' Gives a typed view of the base _DataSource field, and CType throws if that field holds a
    ''' record of another type.
    ''' </summary>
    Public Shadows Property DataSource() As JobOpeningsRecord
      Get
        Return CType(Me._DataSource, JobOpeningsRecord)
      End Get
      Set(ByVal value As JobOpeningsRecord)
        Me._DataSource = value
      End Set
    End Property
  

#Region "Helper Properties"
    
    ''' <summary>
    ''' SaveViewState and LoadViewState carry this value across postbacks. A blank stored value on
    ''' load leaves the current one in place.
    ''' </summary>
    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(ByVal value As String)
        Me._checkSum = value
      End Set
    End Property
    private _checkSum As String

    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields and are not kept in ViewState, so
    ''' each request starts them at their defaults.
    ''' </summary>
    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set (ByVal Value As Integer)
        Me._TotalPages = Value
      End Set
    End Property     

    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set (ByVal Value As Integer)
        Me._PageIndex = Value
      End Set
    End Property     

    Private _PageIndex As Integer
        
    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set (ByVal Value As Boolean)
        Me._DisplayLastPage = Value
      End Set
    End Property

    Private _DisplayLastPage As Boolean
    
#End Region

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    ''' <summary>
    ''' Attached on every Load because handlers added at run time are not kept between requests.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
    End Sub

    ''' <summary>
    ''' A key that is Nothing, empty or whitespace counts as missing, and the row then gets a new
    ''' JobOpeningsRecord instead of Nothing. That gives DataBind and SaveData a non-null source.
    ''' </summary>
    Public Overridable Sub LoadData()
      If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
        Me.DataSource = JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
        Return
      End If

      Me.DataSource = New JobOpeningsRecord()
    End Sub

    ''' <summary>
    ''' The order is: base binding, clearing session-held control values, filling the three display
    ''' fields and the button, and then deciding new versus existing. A null DataSource returns
    ''' early and leaves IsNewRecord and RecordUniqueId as they were.
    ''' </summary>
    Public Overrides Sub DataBind()
      MyBase.DataBind()

      Me.ClearControlsFromSession()

      If Me.DataSource Is Nothing Then
        Return
      End If

      SetExpirationDate()
      SetJobPosition()
      SetOpenDate()
      SetViewRowButton()

      ' IsNewRecord becomes False only for a record whose IsCreated is true. The key is refreshed
      ' only when GetID returns a value, so a record with no ID keeps the previous RecordUniqueId.
      Me.IsNewRecord = True
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False
        If Me.DataSource.GetID IsNot Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If
      End If
    End Sub

    ''' <summary>
    ''' With a specified value, the text is formatted by the column, HTML-encoded and given break
    ''' hints. Otherwise the column's default value is formatted. On either path an empty or
    ''' whitespace result becomes a non-breaking space entity.
    ''' </summary>
    Public Overridable Sub SetExpirationDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ExpirationDateSpecified Then
        Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        If Not IsNothing(formattedValue) Then
          If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
            ' This adds <wbr/> after every run of 11 characters that are not spaces, so long
            ' values can wrap on narrow screens. Encoded entities such as &amp; are matched whole
            ' and never split. For example, "ABCDEFGHIJKLMN" becomes "ABCDEFGHIJK<wbr/>LMN".
            formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
          End If
        End If
        Me.ExpirationDate.Text = formattedValue
      Else
        Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
      End If

      If Me.ExpirationDate.Text Is Nothing OrElse Me.ExpirationDate.Text.Trim() = "" Then
        Me.ExpirationDate.Text = "&nbsp;"
      End If
    End Sub

    ''' <summary>
    ''' When the column is an expandable non-composite foreign key with display-as turned on, the
    ''' raw key's string is passed to GetDFKA for display text. A Nothing result falls back to the
    ''' column's own Format. Without display-as, the raw key's ToString is shown unformatted.
    ''' </summary>
    Public Overridable Sub SetJobPosition()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.JobPositionSpecified Then
        Dim _isExpandableNonCompositeForeignKey As Boolean
        Dim formattedValue As String = ""
        _isExpandableNonCompositeForeignKey = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.JobPosition)
        If _isExpandableNonCompositeForeignKey AndAlso JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
          formattedValue = JobOpeningsTable.GetDFKA(Me.DataSource.JobPosition.ToString(), JobOpeningsTable.JobPosition, Nothing)
          If formattedValue Is Nothing Then
            formattedValue = Me.DataSource.Format(JobOpeningsTable.JobPosition)
          End If
        Else
          formattedValue = Me.DataSource.JobPosition.ToString()
        End If
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        If Not IsNothing(formattedValue) Then
          ' Break hints are added only when the encoded text lacks either "<" or ">". The regex is
          ' the same one used in SetExpirationDate.
          If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
            formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
          End If
        End If
        Me.JobPosition.Text = formattedValue
      Else
        Me.JobPosition.Text = JobOpeningsTable.JobPosition.Format(JobOpeningsTable.JobPosition.DefaultValue)
      End If

      If Me.JobPosition.Text Is Nothing OrElse Me.JobPosition.Text.Trim() = "" Then
        Me.JobPosition.Text = "&nbsp;"
      End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as SetExpirationDate, but for the OpenDate column and its literal.
    ''' </summary>
    Public Overridable Sub SetOpenDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.OpenDateSpecified Then
        Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
        formattedValue = HttpUtility.HtmlEncode(formattedValue)
        If Not IsNothing(formattedValue) Then
          If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
            formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
          End If
        End If
        Me.OpenDate.Text = formattedValue
      Else
        Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
      End If

      If Me.OpenDate.Text Is Nothing OrElse Me.OpenDate.Text.Trim() = "" Then
        Me.OpenDate.Text = "&nbsp;"
      End If
    End Sub

#Region "Helper Functions"
          
    ''' <summary>
    ''' The evaluator's variables are cleared before the given ones are copied in, so an evaluator
    ''' passed in keeps nothing from a previous call. A null result returns "". The format is
    ''' applied only when the formula does not already contain "Format(". For example, formula
    ''' "Amount" with format "C" goes through BaseFormulaUtilsGEN.Format, while "Format(Amount,
    ''' 'C')" with format "C" returns result.ToString().
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables as IDictionary(Of string, object), ByVal includeDS as Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If
      e.Variables.Clear()
      If variables IsNot Nothing Then
        Dim varEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
        While varEnumerator.MoveNext()
          e.Variables.Add(varEnumerator.Current.Key, varEnumerator.Current.Value)
        End While
      End If

      ' With no record given, the formula runs against this row's own DataSource.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      e.CallingControl = Me                  'To be used with sourced fields (PARENT().xxx)
      Dim result As Object = e.Evaluate(formula)
      If result Is Nothing Then
        Return ""
      End If
      If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
      End If
      Return result.ToString()
    End Function
    
    ''' <summary>
    ''' Each shorter overload forwards to the six-argument one. Missing arguments become Nothing and
    ''' includeDS defaults to True, and a Nothing evaluator makes the main overload create a fresh
    ''' FormulaEvaluator.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables as IDictionary(Of string, object), ByVal e As FormulaEvaluator) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function
    
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS as Boolean) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function
    
#End Region
    
#Region "Helper Functions"


    Public Overridable Sub RegisterPostback()
    
    End Sub
    
        
    ''' <summary>
    ''' LoadData runs first, so DataSource is replaced by a fresh fetch by key, or by a new record
    ''' when there is no key. The parent DepartmentsRecordControl is searched for across the whole
    ''' page and loaded if it has no record yet. If no parent or no parent record is found, a
    ''' localized exception is thrown before anything is saved.
    ''' </summary>
    Public Overridable Sub SaveData()
      Me.LoadData()  
      
      Dim parent As DepartmentsRecordControl = CType(Me.Page.FindControlRecursively("DepartmentsRecordControl"), DepartmentsRecordControl)
      If Not IsNothing(parent) AndAlso IsNothing(parent.DataSource) Then
        parent.LoadData()
      End If
      If IsNothing(parent) OrElse IsNothing(parent.DataSource) Then
        Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
      End If

      ' DepartmentID is set from the parent's ID0 before Validate and GetUIData run.
      Me.DataSource.DepartmentID = parent.DataSource.ID0
      Me.Validate()
      
      GetUIData()      
      
      ' Save runs only when some value changed, and only then is the enclosing
      ' JobOpeningsTableControl marked as changed and needing a reset.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
      End If


      
      ' These flags are set even when nothing was saved, so this row's PreRender reloads and
      ' rebinds it.
      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    ''' <summary>
    ''' Calls the per-field getters in a fixed order. In this class they have no body and are
    ''' overridable hooks.
    ''' </summary>
    Public Overridable Sub GetUIData()
      Me.GetExpirationDate()      
      Me.GetJobPosition()      
      Me.GetOpenDate()      
    End Sub
    
    Public Overridable Sub GetExpirationDate() 
      
    End Sub
    
    Public Overridable Sub GetJobPosition() 
      
    End Sub
    
    Public Overridable Sub GetOpenDate() 
      
    End Sub
    
    Public Overridable Function CreateWhereClause() As WhereClause
    
      Return Nothing
    End Function
    
    Public Overridable Sub Validate()
    
    End Sub
    
    ''' <summary>
    ''' A new row has no stored record, so it returns without deleting. Otherwise the key is parsed
    ''' from RecordUniqueId, that record is deleted and the enclosing table is flagged to reload.
    ''' </summary>
    Public Overridable Sub Delete()
      If Me.IsNewRecord Then
        Return
      End If
      
      Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      
      JobOpeningsTable.DeleteRecord(pk)

      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
      CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
    End Sub

        
    ''' <summary>
    ''' Rebinding is skipped when the page already has an error. Any exception here is shown as a
    ''' JavaScript alert instead of failing the request, and EndTransaction in Finally runs on both
    ''' the success and the failure path.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
      
        DbUtils.StartTransaction

        Me.RegisterPostback()
      
        If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                  
          Me.LoadData()
          Me.DataBind()
        
        End If
              
      Catch ex As Exception
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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

#End Region

#Region "Overridden ViewState"

    ''' <summary>
    ''' IsNewRecord was stored as the string "True" or "False" and is read back with Boolean.Parse.
    ''' Missing or blank entries leave the current values unchanged.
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
    ''' Both values are written before the base call, so they are part of the state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      Me.ViewState("CheckSum") = Me.CheckSum

      Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Event Handlers"

    Public Overridable Sub SetViewRowButton()
    End Sub

    ''' <summary>
    ''' The braces in the URL mark an expression that the redirect step fills from this row's
    ''' record. Any RedirectStyle value from the request is passed on in the query string.
    ''' </summary>
    Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    
      Dim url As String = "../JobOpenings/Show-JobOpenings-Mobile.aspx?JobOpenings={PK}"
      If Me.Page.Request("RedirectStyle") <> "" Then
        url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      
      Dim shouldRedirect As Boolean = True
      Dim TargetKey As String = ""
      
      Try
      
        DbUtils.StartTransaction

        url = Me.ModifyRedirectUrl(url, "",True)
        url = Me.Page.ModifyRedirectUrl(url, "",True)
      
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True

        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
      If shouldRedirect Then
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(url)
      End If

    End Sub
    
#End Region

    ''' <summary>
    ''' This overload passes this control to the page's EvaluateExpressions, while the four-argument
    ''' overload uses this control's own EvaluateExpressions.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Errors from GetRecord are swallowed. A missing record is an error only when the URL contains
    ''' "{", so a URL without braces passes through even when there is no record.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As JobOpeningsRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch ignore As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Redirect URL contains an expression but the rec is not defined.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Dim rec As JobOpeningsRecord = Nothing
      Try
        rec = Me.GetRecord()
      Catch ignore As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Redirect URL contains an expression but the rec is not defined.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      ' When includeSession is False, the five-argument overload is called with False as its last
      ' argument.
      If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function

    ''' <summary>
    ''' The loaded DataSource wins. Unlike LoadData, any key that is not Nothing is used for the
    ''' fetch, including a blank one.
    ''' </summary>
    Public Overridable Function GetRecord() As JobOpeningsRecord
      If Me.DataSource IsNot Nothing Then
        Return Me.DataSource
      End If
      If Me.RecordUniqueId IsNot Nothing Then
        Return JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the hosting page does not derive from
    ''' BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return DirectCast(MyBase.Page, BaseApplicationPage)
      End Get
    End Property


#Region "Section for Methods to find Web Controls."
    

    
    ''' <summary>
    ''' Each read of this and the following control accessors runs a fresh recursive search; the
    ''' result is not cached.
    ''' </summary>
    Public ReadOnly Property ExpirationDate() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    
    
    
    Public ReadOnly Property JobPosition() As Global.System.Web.UI.WebControls.Label
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"), Global.System.Web.UI.WebControls.Label)
      End Get
    End Property
    
    
    
    Public ReadOnly Property OpenDate() As Global.System.Web.UI.WebControls.Literal
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), Global.System.Web.UI.WebControls.Literal)
      End Get
    End Property
    
    
    
    Public ReadOnly Property SelectRow1() As Global.System.Web.UI.WebControls.CheckBox
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), Global.System.Web.UI.WebControls.CheckBox)
      End Get
    End Property
    
    
    
    Public ReadOnly Property ViewRowButton() As Global.System.Web.UI.WebControls.ImageButton
      Get
        Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), Global.System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
    

#End Region

  
  End Class
  

End Namespace
