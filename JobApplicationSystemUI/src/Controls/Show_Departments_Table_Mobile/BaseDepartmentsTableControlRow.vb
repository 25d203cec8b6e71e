#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports UI = JobApplicationSystem.UI

#End Region

Namespace Controls.Show_Departments_Table_Mobile

#Region "Base Class for control: DepartmentsTableControlRow"
''' <summary>
''' The BaseDepartmentsTableControlRow implements the user interface and 
''' data manipulation superclass for Show-Departments-Table-Mobile. Do not change the contents
''' of this class. If you want to customize this class, make your changes
''' in the Show-Departments-Table-Mobile.vb file.
''' </summary>
Public Class BaseDepartmentsTableControlRow
        Inherits BaseApplicationRecordControl
#Region "Previous Event Hooks"
            
        ''' <summary>
        ''' This lets data-source code call back into this row's formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#End Region

        Private _PreviousUIData as  Hashtable = New Hashtable()

        
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
            ' Setup the filter and sorts for thie control
        End Sub

        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Event handlers are not kept across postbacks, so the click handler is attached again on
        ' every load.
        AddHandler ViewRowButton.Click, AddressOf ViewRowButton_Click


        End Sub

        
                Public Overridable Sub LoadData()
                    
                            
                    ' An ID that is only whitespace counts as none and leads to a new, empty
                    ' record.
                    If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim <> "" Then
                        DataSource = BaseDepartmentsTable.GetRecord(RecordUniqueId, True)
                        Return
                    End If
                    
                    
                    ' Create a new record.
                    DataSource = New DepartmentsRecord()

                    
                              
                End Sub
                
                Public Overrides Sub DataBind()
                    MyBase.DataBind()

                    Me.ClearControlsFromSession()

                    ' Make sure that the DataSource is initialized.
                    If DataSource Is Nothing Then
                        ' With no record, the Set methods are skipped, so the labels keep whatever
                        ' they showed before.
                        Return
                    End If

                    ' Call the Set methods for each controls on the panel
                    
            SetName()
            SetPhoto()
                                    SetViewRowButton()
            
                    ' Setting hidden controls
                    IsNewRecord = True
                    ' IsNewRecord stays True unless the record exists in the database.
                    ' RecordUniqueId is set only for a stored record that has an ID; LoadData,
                    ' GetRecord and Delete all rely on it.
                    If DataSource.IsCreated Then
                      IsNewRecord = False
                      If DataSource.GetID IsNot Nothing Then
                        RecordUniqueId = DataSource.GetID.ToXmlString()
                      End If
                    End If

                    Dim filterHandled As Boolean = False

        End Sub

        
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub SetName()
        
            ' Setup the control based on the record value.
            If DataSource IsNot Nothing AndAlso DataSource.NameSpecified Then
                
                Dim formattedValue As String = DataSource.Format(BaseDepartmentsTable.Name)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    ' After encoding, the value normally has no literal < or >, so the break
                    ' insertion runs.
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Adds a <wbr/> break point after each run of comments, tags or entities,
                        ' and after every 11 characters that are not spaces, &, < or >. Long names
                        ' can then wrap in a narrow mobile cell. For example, "Engineering
                        ' Department" becomes "Engineering<wbr/> Department", and "R&D" becomes
                        ' "R&amp;<wbr/>D". This has to run after HtmlEncode, or the inserted
                        ' <wbr/> would itself be encoded and shown as text.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.Name.Text = formattedValue

                                     
            ' Setup the control based on the default value defined in the base column
            Else
                   
                Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
                           
            End If

            
        If Me.Name.Text Is Nothing OrElse Me.Name.Text.Trim = "" Then
          ' An empty label would render nothing, so a non-breaking space keeps the cell from
          ' collapsing.
          Me.Name.Text = "&nbsp;"
        End If
              
        End Sub

        
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub SetPhoto()
                
            ' Setup the control based on the record value.
            If DataSource IsNot Nothing AndAlso DataSource.PhotoSpecified Then
                
                ' The table, column and record key are passed through Page.Encrypt, so they are
                ' not sent as plain text in the image URL.
                Me.Photo.ImageUrl = DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Page.Encrypt("Departments", True), Page.Encrypt("Photo", True), Page.Encrypt(DataSource.GetID.ToXmlString(), True), 100R)

                Me.Photo.Visible = True
                                        
            ' Hide the control when there is no photo
            Else
                     
                    ' With no photo, the image is hidden rather than shown as a broken link.
                    Me.Photo.Visible = False
                           
            End If

                  
        End Sub

        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' Callers that pass no evaluator get a fresh one for this call.
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            ' Setup variables to be used in formula
            e.Variables.Clear()

            ' Set Variables if any
            Dim kvp As KeyValuePair(Of String, Object)
            If Not variables Is Nothing Then
                For Each kvp In variables
                    e.Variables.Add(kvp.Key, kvp.Value)
                Next
            End If

            ' Setup the Data source (i.e. the context of the expression)
            If dataSourceForEvaluate Is Nothing Then
                ' When no record is given, formulas are evaluated against this row's own record.
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim value As Object = e.Evaluate(formula)

            ' If the value is nothing then return nothing
            If value Is Nothing Then
                ' Callers get an empty string, never Nothing, for a null result.
                Return ""
            End If

            ' Check if a format has been explicitly provided ?
            Dim bFormatProvided As Boolean = False
            If Not String.IsNullOrEmpty(format) Then
                bFormatProvided = True

                ' Format is provided
                If Not String.IsNullOrEmpty(formula) AndAlso formula.IndexOf("Format(") >= 0 Then
                    bFormatProvided = False
                End If
            End If

            If bFormatProvided Then
                Return Data.BaseFormulaUtilsGEN.Format(value, format)
            Else
                Return value.ToString()
            End If

        End Function

        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
            ' No format is passed here, so the result is the plain ToString of the value.
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function


        
        Public Overridable Sub RegisterPostback()

        
        End Sub

        
        ' event handler for BaseDataSourceControl
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub SaveData()
            
            ' The row is reloaded from the database (or a new record is made) before the UI values
            ' are read. The save then applies only this postback's input, on top of the stored
            ' record.
            LoadData()
            
                            
                    ' Call Validate so that the data saved in the session has the latest values.
                    Validate()

                        
                    GetUIData()

                                  
            ' The database is written only when a field actually changed; an unchanged row causes
            ' no save.
            If DataSource.IsAnyValueChanged Then
                
                  
                DataSource.Save()
                
                
        ' The parent table is flagged too, so it rebinds and shows the saved values on PreRender.
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), UI.Controls.Show_Departments_Table_Mobile.DepartmentsTableControl).DataChanged = True
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), UI.Controls.Show_Departments_Table_Mobile.DepartmentsTableControl).ResetData = True
            
            
            End If
            
                    ' These are set even when nothing was saved, so PreRender still reloads and
                    ' rebinds this row.
                    DataChanged = True
        ResetData = True
              
        End Sub
        
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub GetUIData()
        
            Me.GetName()
            
        End Sub
        
        
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub GetName()
        
        End Sub
        
        Public Overridable Function CreateWhereClause() As WhereClause
                            
            
            Return Nothing
                
        End Function
        

        
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub Validate()
        
        End Sub

        
        
        ' Generate the event handling functions for delete, cancel and save.
        Public Overridable Sub Delete()
            
            
            ' A new record has no stored key, so there is nothing to delete.
            If (Me.IsNewRecord) Then
        
                Return
          
            End If
            
            ' Setup the filter based on the primary keys.
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
                
            BaseDepartmentsTable.DeleteRecord(pk)

                
        ' The parent table is flagged so the deleted row disappears on its rebind.
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), UI.Controls.Show_Departments_Table_Mobile.DepartmentsTableControl).DataChanged = True
        CType(Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), UI.Controls.Show_Departments_Table_Mobile.DepartmentsTableControl).ResetData = True

        End Sub
        
              
        
        Protected Overridable Sub Control_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
            ' Database update, MasterDetail Updates etc.
            Try
        
                DbUtils.StartTransaction
        
                Me.RegisterPostback()
        
                ' The reload happens only when there is no error on the page. After a failed save
                ' or click, the user's input stays on screen instead of being overwritten from the
                ' database.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then     
                    ' Reload the data
                    Me.LoadData()
                    Me.DataBind()
                           
                End If
            
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' This runs in Finally, so every StartTransaction is paired with an
                ' EndTransaction, even when the reload throws.
                DbUtils.EndTransaction
            End Try
        
        End Sub

        
        ' Control state
        
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        
        End Sub
        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' The base state is restored first, so ViewState holds the saved entries before they
            ' are read.
            MyBase.LoadViewState(savedState)

            ' Values are kept as strings. A missing or blank entry leaves the current value.
            ' Boolean.Parse accepts the "True"/"False" text that SaveViewState writes.
            Dim newRecordText As String = CType(ViewState("IsNewRecord"), String)
            If newRecordText IsNot Nothing AndAlso newRecordText.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(newRecordText)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

              End Sub

        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
      
            ' The entries are written before the base call, so they are part of the saved state.
            Return MyBase.SaveViewState()
        End Function
        
        
        ' Generate the event handling functions for button events.
        
        ' event handler for ImageButton
        Public Overridable Sub SetViewRowButton()

          
        End Sub
        
        ' event handler for ImageButton
        ' To customize, override this method in Show-Departments-Table-Mobile.vb
        Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
        
            ' Try to redirect to LinkURL.
            ' To establish a button redirect with ASPX markup, set the ViewRowButton.PostBackUrl:  <BLEND:ImageButton ... PostBackUrl="http://www.google.com" ... />
            ' To establish a button redirect with a web.config rule, use a rule with a <url-action action="RedirectWithData" ... /> clause
            ' To establish a button redirect with a Page State field, use a Page State field with a URL that includes one or more <PageState:Field> tags
            
            Dim url As String = "../Departments/Show-Departments-Mobile.aspx?Departments={PK}"
            ' This keeps the caller's RedirectStyle on the detail page URL.
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
    
            Dim redirect As Boolean = True
            Dim confirmAlert As String = ""
            
            Try
                DbUtils.StartTransaction
                
                    ' {PK} in the URL is replaced from this row's record, encrypted. The
                    ' page-level pass runs after it.
                    url = ModifyRedirectUrl(url, "",True)
          
                ' Note: Master Page is processed after the encryption is performed.
                url = Me.Page.ModifyRedirectUrl(url, "",True)
            Catch ex as Exception
                Me.Page.RollBackTransaction(sender)
                ' On failure the redirect is skipped. ErrorOnPage also stops PreRender from
                ' reloading over the user's input.
                redirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message) 
            Finally
                DbUtils.EndTransaction
            End Try

            If redirect Then
                ' Shouldn't redirect to an empty Url.  If url does arrive as nothing, then
                ' we shouldn't call the Response.Redirect.  Otherwise, it will go to the same page.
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

        Public Property RecordUniqueId() As String
          Get
            ' Kept in ViewState, so the record key survives postbacks without a database lookup.
            Return CType(ViewState("BaseDepartmentsTableControlRow_Rec"), String)
          End Get
          Set(ByVal value As String)
            ViewState("BaseDepartmentsTableControlRow_Rec") = value
          End Set
        End Property

        Public Shadows Property DataSource() As DepartmentsRecord
          Get
            ' The base field is cast on read; a record of another type stored there through the
            ' base class would fail here.
            Return CType(Me._DataSource, DepartmentsRecord)
          End Get
          Set(ByVal value As DepartmentsRecord)
            Me._DataSource = value
          End Set
        End Property

        Private _checkSum As String
        Public Overridable Property CheckSum() As String
          Get
            Return Me._checkSum
          End Get
          Set(ByVal value As String)
            Me._checkSum = value
          End Set
        End Property

  
        ' Required by the CancelButton.
        Private _TotalPages As Integer

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        ' Used by the Goto Page top/bottom controls to display the current page number.
        Private _PageIndex As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        ' Required by the NextButton.
        Private _DisplayLastPage As Boolean

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property



        Public ReadOnly Property Name() As Label
        
        Get
                    ' The control is searched for on every access, not cached.
                    Return CType(MiscUtils.FindControlRecursively(Me, "Name"), Label)     
        End Get
        
        End Property
        
          Public ReadOnly Property Photo() As Image
        
        Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "Photo"), Image)     
        End Get
        
        End Property
        
          Public ReadOnly Property SelectRow() As CheckBox
        
        Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "SelectRow"), CheckBox)     
        End Get
        
        End Property
        
          Public ReadOnly Property ViewRowButton() As ImageButton
        
        Get
                    Return CType(MiscUtils.FindControlRecursively(Me, "ViewRowButton"), ImageButton)     
        End Get
        
        End Property
        

        
        ' Base Class Property for Row Object
            
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing
            Try
                ' Errors from GetRecord are swallowed here; a missing record is handled by the
                ' placeholder check below.
                rec = Me.GetRecord()
            Catch
            End Try

            ' A URL without "{" placeholders needs no record and is evaluated with Nothing. A
            ' placeholder such as {PK} without a record raises a localized error instead.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return Me.EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)

        End Function

        Public Overrides Function EvaluateExpressions(url as String, arg As String, bEncrypt as Boolean, includeSession As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing

            Try
                rec = Me.GetRecord()
            Catch
            End Try
    
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            If includeSession Then
                Return Me.EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)
            Else
                ' With includeSession False, the session is left out of the expression evaluation.
                Return Me.EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt, False)
            End If

        End Function
        

        ''' <summary>
        ''' The in-memory record is preferred. Without one, the record is fetched by the saved key.
        ''' With neither, this throws.
        ''' </summary>
        Public Overridable Function GetRecord() As DepartmentsRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            
            If Not RecordUniqueId Is Nothing Then 
                Return BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)  
            End If
            
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
            
        End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' This row must be hosted on a BaseApplicationPage, or the cast fails.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

End Class
#End Region

End Namespace
