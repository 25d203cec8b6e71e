' Base code-behind for one row of the mobile applications table. It loads an applications record
' by a stored key, shows its first name, last name and photo in child controls found by id, and
' sends the user to a detail page when the row's view button is clicked. LoadData fills DataSource
' and DataBind pushes it into the controls. PreRender runs that pair again whenever a refresh,
' data change or reset is flagged. The record key and the new-record flag survive postbacks in
' view state. Saves and deletes also flag the enclosing ApplicationsTableControl so that the table
' reloads its rows.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business
Imports System.Web.UI.HtmlControls

#End Region

Namespace Controls.Show_Applications_Table_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' The Shadows members further down narrow DataSource and Page to the application-specific types,
''' so the methods here need no casts of their own.
''' </summary>
Public Class BaseApplicationsTableControlRow
        Inherits BaseApplicationRecordControl

#End Region

#Region "Section 2: Do not modify this section."
        
        ''' <summary>
        ''' AddressOf binds whichever EvaluateFormula overload matches the delegate's signature, so
        ''' data-source formatting code can call back into this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    #Region "Base Methods"
    
        Protected Overridable Sub Control_Init(sender As System.Object, e As System.EventArgs) Handles Me.Init
        
        End Sub
     
        Protected Overridable Sub Control_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        
                ' Event subscriptions are not kept between requests, so the click handler must be
                ' attached on every Load, postbacks included. Without it, clicks on the view
                ' button would not reach ViewRowButton_Click.
                AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
        
        End Sub

        ''' <summary>
        ''' Rebuilds DataSource from RecordUniqueId. A non-blank key fetches the stored record,
        ''' while a missing or whitespace-only key yields a fresh, unsaved ApplicationsRecord.
        ''' PreRender calls this before DataBind, and SaveData calls it first, so any earlier
        ''' DataSource object is replaced.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource object.
            If (Not Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
                Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
                ' Returning here keeps the fetched record from being overwritten by the empty
                ' record below.
                Return
            End If
            
            Me.DataSource = New ApplicationsRecord()
            
                    
        End Sub
        
        ''' <summary>
        ''' Base binding runs first, then the session copies of controls are cleared, so the values
        ''' shown come from the record rather than from an earlier request.
        ''' </summary>
        Public Overrides Sub DataBind()
        
            MyBase.DataBind()
            
            ' Clear all the controls from the ViewState and Session.
            Me.ClearControlsFromSession()
            
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record there is nothing to bind, and IsNewRecord keeps whatever value it
                ' already had.
                Return
            End If

          
            ' Setup the data-bound controls.
        
                    Me.SetFirstName()
            
                    Me.SetLastName()
            
                    Me.SetPhoto()
            
                    Me.SetViewRowButton()
            
        
            ' A row counts as new until its record reports IsCreated. A created record also
            ' refreshes RecordUniqueId with its key as an XML string, which Delete later turns
            ' back into a key with KeyValue.XmlToKey.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
            
                If DataSource.GetID IsNot Nothing Then
                    RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If
            
            Dim bindingRowState As Boolean = False

    

        End Sub

        
        ''' <summary>
        ''' Shows the first name formatted, HTML-encoded and given wrap points. When there is no
        ''' record or the field is unset, the column's default value is formatted instead. A blank
        ''' result becomes a non-breaking space, so the label never renders empty.
        ''' </summary>
        Public Overridable Sub SetFirstName()
        
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.FirstNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.FirstName)

                '' HTML encode the formatted value.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' HtmlEncode has already turned literal angle brackets into entities, so for
                ' encoded text the check below passes and the wrap pattern runs.
                If formattedValue IsNot Nothing Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' This inserts <wbr/> after each run of 11 characters that holds no space,
                        ' & or angle bracket, and after each entity or tag, so long names can
                        ' wrap. For example, "Alexandrinas" becomes "Alexandrina<wbr/>s", and
                        ' "A&B", encoded as "A&amp;B", becomes "A&amp;<wbr/>B".
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.FirstName.Text = formattedValue                                                  
            Else
                ' Used both when DataSource is Nothing and when FirstNameSpecified is false.
                Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
            End If
        
            ' Trim also catches whitespace-only text. Label text is written out as markup, so
            ' &nbsp; renders as a space rather than as literal characters.
            If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then Me.FirstName.Text = "&nbsp;"
        End Sub
                
        ''' <summary>
        ''' Follows the same steps as SetFirstName for the last-name column: encoding, wrap points
        ''' and the &amp;nbsp; fallback. The two methods need to be kept in step when either
        ''' changes.
        ''' </summary>
        Public Overridable Sub SetLastName()
        
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.LastNameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)

                '' HTML encode the formatted value.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                If formattedValue IsNot Nothing Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' For example, a 23-character name with no spaces becomes
                        ' "Abcdefghijk<wbr/>lmnopqrstuv<wbr/>w". The pattern matches two full runs
                        ' of 11 characters and leaves the last character unmatched.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.LastName.Text = formattedValue                                                  
            Else
                Me.LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
            End If
        
            If Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "" Then Me.LastName.Text = "&nbsp;"
        End Sub
                
        ''' <summary>
        ''' When a photo is stored, the image URL is built from the photo column and the image is
        ''' shown. Otherwise the image is hidden and its URL is left as it was.
        ''' </summary>
        Public Overridable Sub SetPhoto()
        
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified Then
                ' The table name, the column name and the record key in XML form (the same form
                ' RecordUniqueId holds) each pass through Page.Encrypt before going into the URL.
                ' This line needs DataSource.GetID to return a key.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
                
                Me.Photo.Visible = True
            Else
                Me.Photo.Visible = False
            End If
        
        End Sub
        
        
                
        ' These functions are maintained for backward compatibility.
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                        ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                                        ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            ' This is the full overload that every other EvaluateFormula overload calls. A missing
            ' evaluator is created here, and the record defaults to this row's DataSource when
            ' none is passed.
            If e Is Nothing Then e = New FormulaEvaluator()
            ' Clearing first means a reused evaluator sees only the variables passed in this call,
            ' not ones left over from earlier evaluations.
            e.Variables.Clear()
            If Not variables Is Nothing Then
                For Each entry As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(entry.Key, entry.Value)
                Next
            End If
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim returnObj As Object = e.Evaluate(formula)
            ' A Nothing result comes back as an empty string, never as Nothing.
            If returnObj Is Nothing Then
                Return ""
            End If
            ' The format string is applied only when the formula does not already contain
            ' "Format(", so a formula that formats its own result is not formatted a second time.
            ' An empty formula with a non-empty format is still formatted. Without a format, the
            ' result's ToString is returned.
            If (Not String.IsNullOrEmpty(format)) AndAlso ((String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)) Then
                Return Data.BaseFormulaUtilsGEN.Format(returnObj, format)
            End If
            Return returnObj.ToString()
        End Function
        
        ''' <summary>
        ''' The shorter overloads below fill in defaults: no evaluator (so a new one is made),
        ''' includeDS True, and Nothing for any format or variables left out.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                        ByVal format As String, ByVal variables As IDictionary(Of String, Object), _
                                        ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                        ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                        ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                                        ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function


        ''' <summary>
        ''' Empty hook that PreRender calls on every request before any rebinding. Derived rows can
        ''' override it.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
        
        End Sub

        ''' <summary>
        ''' Reloads the record, validates it and copies UI values into it, then saves only if some
        ''' value changed. Either way the row is flagged with DataChanged and ResetData, so
        ''' PreRender reloads and rebinds it. The parent table is flagged only when a save actually
        ''' happened.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Poplate the record from the database so that only the changes are saved.
            ' The population starts with the top-level table, and cascades through to
            ' all child tables, in a depth-first order.
            Me.LoadData()
            
            ' Perform validations on this table.
            Me.Validate()

            ' Any custom data validation logic can go here.
                                     
            Me.GetUIData()

            
                    
            If Me.DataSource.IsAnyValueChanged Then
                ' Save data into the database. The population starts with the
                ' top-level table, and cascades through to all child tables, in
                ' a depth-first order.
                Me.DataSource.Save()

                ' The parent is looked up by the name ApplicationsTableControl, and the cast
                ' requires the row to sit inside that control. Setting both flags makes the table
                ' reload its rows after the save.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
                
            End If
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Calls the per-field getters in column order. They are the override points for copying
        ''' control values into DataSource before SaveData checks IsAnyValueChanged.
        ''' </summary>
        Public Overridable Sub GetUIData()
        
                    Me.GetFirstName()
            
                    Me.GetLastName()
            
        End Sub
        
        Public Overridable Sub GetFirstName()
          
        End Sub
                
        Public Overridable Sub GetLastName()
          
        End Sub
                
        
        ''' <summary>
        ''' Always returns Nothing, so a caller gets no filter from a row.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        
            Dim wc As WhereClause
            Dim bDoWeNeedToRestrict As Boolean = False
            
            '' We don't need to do this for Records views.
            Return Nothing
            
        End Function
                
        
        ''' <summary>
        ''' Empty validation hook that SaveData runs after LoadData and before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()
        
        End Sub

        ''' <summary>
        ''' Deletes the stored record by parsing RecordUniqueId back into a key. A row still marked
        ''' new has nothing stored, so it returns early. Afterwards the parent table is flagged so
        ''' the deleted row disappears from it.
        ''' </summary>
        Public Overridable Sub Delete()                
            If Me.IsNewRecord Then
                Return
            End If
            
            
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseApplicationsTable.DeleteRecord(pkValue)

            ' Like SaveData, this requires the row to be inside an ApplicationsTableControl.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
        End Sub
        
        ''' <summary>
        ''' Rebinds at the last stage before rendering, inside one transaction. An exception becomes
        ''' a browser alert instead of failing the request, and EndTransaction runs in Finally
        ''' whether binding succeeded or not.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
            '' The Record usually deosn't data bind on PostBack. So we need this.
            Try
                DbUtils.StartTransaction()
                
                Me.RegisterPostback()
                ' When the page already has an error, no rebind happens, so the controls keep the
                ' values from the failed request instead of being overwritten from the database.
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
            
        ''' <summary>
        ''' Defers entirely to the base class; this override gives derived rows a place to save
        ''' extra controls.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        
        End Sub
        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
        End Sub
            
        ''' <summary>
        ''' Restores the IsNewRecord and CheckSum values written by SaveViewState. A missing or
        ''' blank entry leaves the current value in place. Boolean.Parse accepts the "True" or
        ''' "False" text that ToString wrote.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            Dim isNewRecordState As String = CStr(ViewState("IsNewRecord"))
            If isNewRecordState IsNot Nothing AndAlso isNewRecordState.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordState)
            End If
            
            Dim myCheckSum As String = CStr(ViewState("CheckSum"))
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
                
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These writes must come before the base call so that they are part of the state it
            ' returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
                 
            Return MyBase.SaveViewState()
        End Function
        
        ''' <summary>
        ''' Sets the Add/Search Button on the ApplicationsTable Control.
        ''' </summary>
        
        Public Overridable Sub SetViewRowButton()
        
        End Sub
        
        ''' <summary>
        ''' Builds the detail-page URL and carries over any RedirectStyle request value. The row and
        ''' then the page expand the {PK} placeholder with encryption. On failure the transaction is
        ''' rolled back, the page is marked in error, an alert is registered and no redirect
        ''' happens.
        ''' </summary>
        Public Overridable Sub ViewRowButton_Click(sender As Object, args As ImageClickEventArgs)
                
            Dim formUrl As String = "../Applications/Show-Applications-Mobile.aspx?Applications={PK}"
            
            If Page.Request("RedirectStyle") <> "" Then
                formUrl &= "&RedirectStyle=" & Page.Request("RedirectStyle")
            End If
            
            
            ' Determine if the OnClick "redirect" statements should be processed.
            Dim runRedirects As Boolean = True
            Dim urlArgument As String = ""
            Try
                DbUtils.StartTransaction()
                
                formUrl = ModifyRedirectUrl(formUrl, urlArgument, True)
                ' The row's expansion runs first, so {PK} already holds this row's key by the time
                ' the page applies its own expressions.
                formUrl = Page.ModifyRedirectUrl(formUrl, urlArgument, True)


                
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                runRedirects = False
                Page.ErrorOnPage = True

                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction()
            End Try
            If runRedirects Then
                ' The redirect sits outside the Try, so ending the response is not caught and
                ' reported as a click error.
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(formUrl)            
            End If
                            

        End Sub

        
    #End Region

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable = New System.Collections.Hashtable()

        
        ''' <summary>
        ''' Holds the key of the bound record as an XML string, kept in view state so the row can
        ''' reload the same record on postback. LoadData treats Nothing or a blank value as a new
        ''' record.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseApplicationsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseApplicationsTableControlRow_Rec") = value
            End Set
        End Property
        
        
        
        ''' <summary>
        ''' Typed view over the base _DataSource field. The CType cast throws if a different record
        ''' type was stored there.
        ''' </summary>
        Public Shadows Property DataSource() As ApplicationsRecord
            Get
                Return CType(Me._DataSource, ApplicationsRecord)                
            End Get
            Set(Value As ApplicationsRecord)
                Me._DataSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Round-tripped through view state by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum As String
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


    
             
        ' Controls that hold the fields of the ApplicationsRecord record.
        
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Label
            Get
                ' Each control property searches the row's descendants by id on every access
                ' rather than caching the result.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Label)
            End Get
        End Property          
        
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Label)
            End Get
        End Property          
        
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property          
        
        Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property          
        
        Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property          
         

            
        ''' <summary>
        ''' Get the URL for this page, modify it for this control, and register it with the Navigation object.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Hands the URL to the page, passing this row as the control whose record supplies
            ' placeholder values.
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            ' Routes through this row's own EvaluateExpressions so that the includeSession choice
            ' is honoured.
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        ''' <summary>
        ''' Failures from GetRecord are swallowed, because only a URL containing "{" needs a record.
        ''' For example, "../x.aspx" passes with rec Nothing, while "...?Applications={PK}" throws
        ''' the localized error.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As ApplicationsRecord = Nothing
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
            Dim rec As ApplicationsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
            
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, the base overload is called with an extra False
            ' argument; when it is True, the four-argument form is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        
        ''' <summary>
        ''' Prefers the DataSource already loaded, then fetches by RecordUniqueId, and throws a
        ''' localized error when neither exists. Unlike LoadData, it treats a blank key as present
        ''' and tries to fetch with it.
        ''' </summary>
        Public Overridable Function GetRecord() As ApplicationsRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            If Not (Me.RecordUniqueId Is Nothing) Then
                Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
        
        
        ''' <summary>
        ''' Narrows the page to BaseApplicationPage, which supplies Encrypt, ErrorOnPage,
        ''' RollBackTransaction and the expression methods used above. The cast throws on any other
        ''' page type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get    
        End Property

#End Region
        
End Class

End Namespace
