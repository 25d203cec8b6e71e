Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Show_UserRole_Table_Mobile

''' <summary>
''' One row of the mobile user-role table. It binds one UserRoleRecord, keeps its key and new-record
''' flag across postbacks, and saves, deletes or opens that record.
''' </summary>
Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

        ' All derived classes must define Control_Init and Control_Load exactly as below
        ' and preferably call their base's 
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Load runs once per request, so the click handler is attached only once.
            AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click

        End Sub

        Public Overridable Sub LoadData()
            ' Load the data from the database into the Record object
            If Me.RecordUniqueId IsNot Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
                ' Load the record based on the record id stored in Hidden Field
                Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            Me.DataSource = New UserRoleRecord()
        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values from the database record.
            ' Before binding new data, we must clear any controls that were previously bound
            MyBase.DataBind()
            Me.ClearControlsFromSession()

            If Me.DataSource Is Nothing Then
                Return
            End If
            ' Please set the control properties for optimized performance for Mobile devices
            Me.SetRoleID()
            Me.SetUserId0()
            Me.SetViewRowButton()

        'The default value for the flag is false, means new record. But its value will be set
        'during Session data get populated with the true value if the record is edit state.
        Me.IsNewRecord = True

        'If Record exists for this record control, it will set IsNewRecord value to the false.
        If (Me.DataSource.IsCreated) Then
            Me.IsNewRecord = False

            ' Do not change,  this is a unique record Id that is used by the page.
            If Me.DataSource.GetID IsNot Nothing Then
                ' This XML key is what LoadData, GetRecord and Delete read back, so it must be
                ' written whenever a stored record is bound.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If

            Dim shouldSetDefaultValue As Boolean = False

        End Sub

        Public Overridable Sub SetRoleID()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RoleIDSpecified Then

                Dim displayVal As String = ""
                Dim bIsFkColumnExpandable As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)

                    If bIsFkColumnExpandable AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                        ' Shows the related record's display text; Nothing means no such text was
                        ' found, so the formatted raw value is used.
                        displayVal = BaseUserRoleTable.GetDFKA(Me.DataSource.RoleID.ToString, BaseUserRoleTable.RoleID, Nothing)
                        If displayVal Is Nothing Then
                            displayVal = Me.DataSource.Format(BaseUserRoleTable.RoleID)
                        End If
                    Else
                        displayVal = Me.DataSource.RoleID.ToString
                    End If
                    ' Encoding must happen before the <wbr/> insertion. Reversed, the inserted
                    ' markup would itself be escaped and show as text. After encoding, no raw < or
                    ' > is left, so the check below passes.
                    displayVal = HttpUtility.HtmlEncode(displayVal)

                If Not IsNothing(displayVal) Then
                    If displayVal.IndexOf("<") < 0 OrElse displayVal.IndexOf(">") < 0 Then
                        ' Inserts <wbr/> after each run of 11 characters that are not whitespace,
                        ' &, < or >, and after any whole comment, tag or entity, so long values
                        ' can wrap in a narrow mobile cell. For example "ABCDEFGHIJKLMN" becomes
                        ' "ABCDEFGHIJK<wbr/>LMN", and "&amp;" stays whole with <wbr/> after it.
                        displayVal = Regex.Replace(displayVal, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.RoleID.Text = displayVal
            Else ' Me.DataSource.RoleIDSpecified 
                ' With no value in the record, the column's formatted default is shown.
                Me.RoleID.Text = BaseUserRoleTable.RoleID.Format(BaseUserRoleTable.RoleID.DefaultValue)
            End If

            If Me.RoleID.Text Is Nothing OrElse Me.RoleID.Text.Trim = "" Then
                ' A non-breaking space keeps the cell from collapsing when there is nothing to
                ' show.
                Me.RoleID.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetUserId0()
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserId0Specified Then

                Dim displayVal As String = ""
                Dim bIsFkColumnExpandable As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)

                    If bIsFkColumnExpandable AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                        ' Same display-as lookup as for RoleID, falling back to the formatted
                        ' value.
                        displayVal = BaseUserRoleTable.GetDFKA(Me.DataSource.UserId0.ToString, BaseUserRoleTable.UserId0, Nothing)
                        If displayVal Is Nothing Then
                            displayVal = Me.DataSource.Format(BaseUserRoleTable.UserId0)
                        End If
                    Else
                        displayVal = Me.DataSource.UserId0.ToString
                    End If
                    ' Encode before adding <wbr/> so only the inserted breaks stay markup.
                    displayVal = HttpUtility.HtmlEncode(displayVal)

                If Not IsNothing(displayVal) Then
                    If displayVal.IndexOf("<") < 0 OrElse displayVal.IndexOf(">") < 0 Then
                        ' Same wrapping rule as for RoleID: a break opportunity after every 11
                        ' unbroken characters or whole entity.
                        displayVal = Regex.Replace(displayVal, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.UserId0.Text = displayVal
            Else ' Me.DataSource.UserId0Specified 
                Me.UserId0.Text = BaseUserRoleTable.UserId0.Format(BaseUserRoleTable.UserId0.DefaultValue)
            End If

            If Me.UserId0.Text Is Nothing OrElse Me.UserId0.Text.Trim = "" Then
                ' Keeps the cell from collapsing when the user value is empty.
                Me.UserId0.Text = "&nbsp;"
            End If
        End Sub

        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' The evaluator may be passed in and reused, so leftover variables from an earlier
            ' call are cleared first.
            e.Variables.Clear()

            If Not variables Is Nothing Then
                For Each element As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(element.Key, element.Value)
                Next
            End If

            ' With no record given, formulas evaluate against this row's record.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim val As Object = e.Evaluate(formula)
            ' A Nothing result is shown as an empty string.
            If val Is Nothing Then
                Return ""
            End If
            'Need to pass in a format that starts with "{0:" and ends with "}"
            If Not String.IsNullOrEmpty(format) Then
                ' The format, such as "{0:C}", is applied only when the formula does not call
                ' Format( itself, so a value is not formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If
            Return val.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads all end in the six-argument one, defaulting to no format, no
        ''' variables, includeDS True and a new evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        Public Overridable Sub RegisterPostback()
        End Sub
        Public Overridable Sub SaveData()
            'The LoadData method connects to the database and first queries the
            'record, locking the database record for update. It then populates
            'the record object with the data from the database then load data from
            'the record into the controls.

            LoadData()
            ' LoadData runs first, so values are applied to the stored record, or to a new one
            ' when no id is held.
            Me.Validate()
            ' Below code sets the record field values based on the values entered on the web page
            Me.GetUIData()

            ' Following check can determine if the record was modified by some other user.
            ' To enable optimistic concurrency control, set property CheckIfModifiedBeforeSave in the page's DataSource control to True, 
            ' though you may want to enable based on a query string parameter
            ' For more information refer to SqlDataSourceControl CheckIfModifiedBeforeSave property.
            ' If SqlDataSourceControl determines that the record was modified by some other user, it will throw an exception which is then handled 
            ' in the Page_Error event of the page
            If Me.DataSource.IsAnyValueChanged Then
                ' Saves only when a field changed, and only then marks the parent table for
                ' reload.
                Me.DataSource.Save()
                ' The row must sit inside a control with the ID UserRoleTableControl; otherwise
                ' the cast yields Nothing and setting the flag throws.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If
            ' Set even when nothing was saved, so PreRender always reloads and rebinds this row.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub
        Public Overridable Sub GetUIData()
            Me.GetRoleID()
            Me.GetUserId0()
        End Sub

        Public Overridable Sub GetRoleID()
        End Sub

        Public Overridable Sub GetUserId0()
        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause
            Dim bIsFKForTableUserRole As Boolean = False


            Return Nothing
        End Function

        ' To customize, override this method in UserRoleTableControlRow.
        Public Overridable Sub Validate()
        End Sub

        Public Overridable Sub Delete()

            ' A new record was never stored, so there is nothing to delete.
            If Me.IsNewRecord() Then
                Return
            End If

            ' RecordUniqueId must hold the XML key written by DataBind; XmlToKey turns it back
            ' into the primary key.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseUserRoleTable.DeleteRecord(pkValue)

            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' This Is the last event raised before the HTML for the control Is generated.
            Try
                DbUtils.StartTransaction

                ' Register Javascript and postbacks
                Me.RegisterPostback()

                ' Reload only when no error is flagged, so after a failure the user's entries stay
                ' on screen instead of being overwritten from the database.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load data from the database
                    Me.LoadData()
                    ' Populate the Web page UI with data from the database
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Errors are shown as a script alert rather than left to break the page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' Runs even when loading fails, so the transaction opened above is always closed.
                DbUtils.EndTransaction
            End Try
        End Sub


        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
            ' You can also save non-webcontrol variables to the session.
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            ' You can also clear session variables that were saved in SaveControlsToSession method.
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Stored as a string; a missing or blank entry leaves IsNewRecord at its current
            ' value.
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Written before the base call so both values are part of the state that call returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function


        '  To customize the rendering in code, override this method in UserRoleTableControlRow
        Public Overridable Sub SetViewRowButton()
        End Sub

        ' Handle Button Events

        Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' The redirect URL is set on the Properties, Bindings.
            ' Optionally, modify the URL by setting properties on the RedirectURL object, 
            ' or redirect to another URL altogether.
            
            Dim url As String = "../UserRole/Show-UserRole-Mobile.aspx?UserRole={PK}"
            ' Carries the current RedirectStyle through to the detail page when the request has
            ' one.
            If Me.Page.Request("RedirectStyle") <> "" Then
               url = url + "&RedirectStyle=" + Me.Page.Request("RedirectStyle") 
            End If
            
            Dim shouldRedirect As Boolean = True

            Dim formatArg As String = ""

            Try
                DbUtils.StartTransaction

                ' Placeholders such as {PK} are filled from this row's record and encrypted, first
                ' at row level and then at page level.
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception
                ' On failure nothing is redirected, and ErrorOnPage stops PreRender from reloading
                ' over the user's input.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = false
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If shouldRedirect Then
                ' Set before redirecting so control values are kept in session for the next page.
                Me.Page.ShouldSaveControlsToSession = True
                ' Kept outside the Try, so the end of response that Redirect raises is not caught
                ' as an error and rolled back.
                Me.Page.Response.Redirect(url)
            End If
        End Sub


        Private _PreviousUIData As New Hashtable
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set
                _PreviousUIData = Value
            End Set
        End Property


        '''<summary>
        ''' This RecordUniqueId is used in loading the Data Source for the control.
        '''</summary>
        Public Property RecordUniqueId() As String
            Get
                ' Kept in ViewState so the row can find its record again on postback.
                Return CType(Me.ViewState("BaseUserRoleTableControlRow_Rec"), String)
            End Get
            Set
                Me.ViewState("BaseUserRoleTableControlRow_Rec") = value
            End Set
        End Property

        Public Property DataSource() As UserRoleRecord
            Get
                ' DirectCast throws if the base holds a record of another type.
                Return DirectCast(MyBase._DataSource, UserRoleRecord)
            End Get
            Set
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

        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _DisplayLastPage As Boolean


        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set
                _TotalPages = Value
            End Set
        End Property

        
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set
                _PageIndex = Value
            End Set
        End Property

        
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set
                _DisplayLastPage = Value
            End Set
        End Property

        Public ReadOnly Property RoleID() As System.Web.UI.WebControls.Literal
            Get
                ' Found by ID on each access; returns Nothing if the template has no such control.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        Public ReadOnly Property UserId0() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), System.Web.UI.WebControls.Label)
            End Get
        End Property


        Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        ''' <summary>
        ''' The page evaluates the URL with this row as context, so placeholders resolve against
        ''' this row's record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function


        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
           
            ' Shortcircuit for better performancs
            Dim rec As UserRoleRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch 
                ' This exception will be thrown if the rec could Not  be retrieved.
            End Try
            ' A missing record only matters when the URL still has { placeholders to fill;
            ' otherwise it is evaluated with Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Expression requires the record, you are out of luck...
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)		
            
        End Function


        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
           
            ' Shortcircuit for better performancs
            Dim rec As UserRoleRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch 
                ' This exception will be thrown if the rec could Not  be retrieved.
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Expression requires the record, you are out of luck...
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
			' includeSession True uses the four-argument overload; otherwise false is passed on
			' explicitly.
			If includeSession Then
				Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)		
			End If	
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, false)		
            
        End Function


        ''' <summary>
        ''' Tries the bound record first, then a fresh read by the stored id, and throws if neither
        ''' is available.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRoleRecord
            
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            
            If Me.RecordUniqueId IsNot Nothing Then
                Return BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            End If

            
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
            
        End Function

        ''' <summary>
        ''' Throws if the hosting page does not derive from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

End Class

End Namespace
