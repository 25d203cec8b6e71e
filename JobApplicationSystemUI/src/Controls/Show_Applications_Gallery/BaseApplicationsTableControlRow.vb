' Displays one job-application record as a gallery row, with a last-name link and a photo button,
' both of which redirect to that record's detail page. The row keeps its record key and new-record
' flag in view state. On each render, if the page was refreshed or the row was flagged as changed,
' it reloads the record through LoadData and rebinds it through DataBind. SaveData and Delete
' write to the database and flag the parent "ApplicationsTableControl" so it rebinds too. Every
' EvaluateFormula overload forwards to the single six-argument version, and redirect URLs have
' their "{...}" placeholders filled from this row's record through EvaluateExpressions.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

#End Region



Namespace Controls.Show_Applications_Gallery


    ''' <summary>
    ''' Each instance shows one ApplicationsRecord; save and delete reach the parent table control
    ''' by looking it up by the name "ApplicationsTableControl" and casting it.
    ''' </summary>
    Public Class BaseApplicationsTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to whichever EvaluateFormula overload matches the delegate's signature, so code
        ''' holding only the delegate still evaluates formulas against this row's record.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Section 1: These properties and methods can be overriden in ApplicationsTableControlRow to provide custom functionality for the ApplicationsTableControlRow control."


        ''' <summary>
        ''' Empty hook for derived classes; it runs on every Init.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        ''' <summary>
        ''' The handlers are attached on every Load, because the control tree is rebuilt each
        ''' request and a click event only reaches a handler attached before events are raised.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            AddHandler Me.Photo.Click, AddressOf Photo_Click

            AddHandler Me.LastName.Click, AddressOf LastName_Click

        End Sub

        ''' <summary>
        ''' A key of Nothing, "" or only spaces gives a blank new record instead of a database
        ''' lookup, so binding always has a DataSource to work with.
        ''' </summary>
        Public Overridable Sub LoadData()

            If Not (Me.RecordUniqueId Is Nothing) AndAlso _
                Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = ApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New ApplicationsRecord()
            End If

        End Sub

        Public Overrides Sub DataBind()

            ' The DataBind method binds the user interface controls to the values
            ' from the database record, so that they may be displayed on the webpage.
            ' DataBind operates by calling the Set<ColumnName> method for each column in the 
            ' database record.

            MyBase.DataBind()

            ' Session-stored control values are cleared first so stale values are not shown over
            ' the freshly bound record.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record the photo is hidden and the last-name link is left as it was.
                Me.Photo.Visible = False
                Return
            End If
            Me.Photo.Visible = True


            ' Call the Set methods for each controls on the panel

            Me.SetLastName()
            Me.SetPhoto()
            ' IsNewRecord ends False only when the record is created and has an ID; a record with
            ' no ID is forced back to True below whatever IsCreated reports.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Me.DataSource.GetID IsNot Nothing Then
                    ' The key is stored as XML so a later postback can reload the record through
                    ' LoadData and Delete can parse it with KeyValue.XmlToKey.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
                End If

            End If
            If Me.DataSource.GetID Is Nothing Then
                Me.IsNewRecord = True
            End If

            Dim isFirstLoad As Boolean = False


        End Sub

        ''' <summary>
        ''' Passes this row's DataSource as the record argument of the Page method.
        ''' </summary>
        Public Overridable Function GetImageWithOverlaidText(ByVal imgFieldName As String, ByVal otherFieldName As Object, ByVal redirectURL As String) As String

            ' This function calls the Page method with the same signature.  Look in the Page
            ' class in BaseApplicationPage.vb for more information.
            Return Me.Page.GetImageWithOverlaidText(imgFieldName, DataSource, otherFieldName, redirectURL)
        End Function


        ''' <summary>
        ''' For the value "Smith" the link shows "Smith" and the tooltip "Go to Smith";
        ''' "&lt;wbr/&gt;" break hints are stripped because a tooltip is plain text. Without a value
        ''' only Text is reset, to the column's formatted default.
        ''' </summary>
        Public Overridable Sub SetLastName()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.LastNameSpecified Then

                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.LastName)
                Me.LastName.Text = formattedValue
                Me.LastName.ToolTip = "Go to " + Me.LastName.Text.Replace("<wbr/>", "")
            Else
                Me.LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
            End If
        End Sub

        ''' <summary>
        ''' DataBind sets the photo visible before calling this, so the final visibility is decided
        ''' here by whether the record has a photo.
        ''' </summary>
        Public Overridable Sub SetPhoto()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PhotoSpecified Then

                ' The table name, column name and record key are each encrypted into the image
                ' URL, with 100 passed as the last argument. GetID must be non-null whenever
                ' PhotoSpecified is true, because ToXmlString is called on it.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
                'image URL ends with dimensions
                Me.Photo.Visible = True
            Else
                Me.Photo.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Every overload ends here. The evaluator's variables are cleared and refilled from the
        ''' caller's dictionary, and the data source defaults to this row's record. The result is
        ''' formatted only when a format is given and the formula has no "Format(" call of its own.
        ''' For example, formula "=Salary" with format "c" goes through BaseFormulaUtilsGEN.Format,
        ''' while "=Format(Salary, ...)" returns the raw ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' A caller-supplied evaluator may still hold variables from an earlier call, so they
            ' are cleared before the new set is copied in.
            e.Variables.Clear()
            If variables IsNot Nothing Then

                ' Setup evaluation variables
                Dim variableEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While (variableEnumerator.MoveNext)
                    e.Variables.Add(variableEnumerator.Current.Key, variableEnumerator.Current.Value)
                Loop
            End If
            If dataSourceForEvaluate Is Nothing Then

                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me


            Dim result As Object = e.Evaluate(formula)
            ' A formula yielding Nothing becomes an empty string instead of a null being handed to
            ' display code.
            If result Is Nothing Then

                Return ""
            End If
            If Not String.IsNullOrEmpty(format) AndAlso _
                (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then

                Return BaseFormulaUtilsGEN.Format(result, format)
            End If

            Return result.ToString

        End Function

        ''' <summary>
        ''' Passing Nothing for the evaluator makes the main overload create a fresh one.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)


        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)


        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)


        End Function

        ''' <summary>
        ''' The format is Nothing here, so the result always comes back as plain ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)


        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)


        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)


        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)


        End Function

        ''' <summary>
        ''' Called from Control_PreRender on every render, inside the transaction.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

            ' To cause an event handler to be called on a postback register it here.
            ' Postbacks are typically caused by button presses and calendar control (pop-up).

        End Sub

        ''' <summary>
        ''' The order matters. LoadData re-reads the stored record (or builds a blank one), then
        ''' Validate runs, then GetUIData copies UI values onto that record. The database is
        ''' written, and the parent flagged, only if some value changed, but this row is always
        ''' flagged to reload on the next PreRender.
        ''' </summary>
        Public Overridable Sub SaveData()

            Me.LoadData()

            ' The Validate method implements any data validation code for the 
            ' user interface controls and sets the "ErrorOnPage" property.
            ' If it is true then an error message is displayed when the page is refreshed.
            Me.Validate()

            ' The GetUIData copies the data from the UI controls to the record object.
            Me.GetUIData()

            ' Copy the data from the record object to the database.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' Setting the parent's DataChanged and ResetData makes the whole table rebind, so
                ' the saved row shows its new values in context.
                CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
            End If
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' LastName is a navigation link, and the base GetLastName copies nothing back, so the
        ''' record is changed here only by overrides.
        ''' </summary>
        Public Overridable Sub GetUIData()

            ' Get values from the UI controls and update the Record object with new values.

            Me.GetLastName()

        End Sub

        Public Overridable Sub GetLastName()

        End Sub

        ''' <summary>
        ''' Returns Nothing, so no filter comes from this row unless an override supplies one.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            Dim wc As WhereClause = Nothing

            Dim isFirstLoad As Boolean = False


            Return wc
        End Function

        Public Overridable Sub Validate()

            ' Define custom validation in the derived class that overrides this method.

        End Sub

        ''' <summary>
        ''' A new record has no stored key to delete, so it is skipped; otherwise the key comes from
        ''' the RecordUniqueId that DataBind saved.
        ''' </summary>
        Public Overridable Sub Delete()

            If Me.IsNewRecord = True Then
                Return
            End If

            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            ' After the delete, the parent table control is flagged so its next bind drops the
            ' removed row.
            ApplicationsTable.DeleteRecord(pkValue)
            CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' The transaction wraps both postback registration and any reload. Errors are shown as a
        ''' browser alert instead of propagating, and EndTransaction in Finally runs on every path.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try

                ' Every time the control is rendered the RegisterPostback method is called.
                ' Controls that cause postback must be registered to do so in the RegisterPostback
                ' method.

                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Reload is skipped when the page already has an error, so the user's entries and
                ' messages are not overwritten by stored values.
                If Not Me.Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' The DataSource may already be populated during populate session data procedures (e.g. single record)
                    Call Me.LoadData
                    Me.DataBind()

                End If

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Adds nothing to the base behaviour; it is the place for derived classes to save extra
        ''' control values.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()


        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

        End Sub

        ''' <summary>
        ''' Restores the two values SaveViewState wrote; a missing or blank entry leaves the current
        ''' value. Boolean.Parse accepts the "True"/"False" text that ToString produced.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso _
                 isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso _
                myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        ''' <summary>
        ''' The values are written before the base call so they are part of the state the base
        ''' serializes.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()

        End Function

        '  event handler for Photo.Click
        Public Overridable Sub Photo_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            ' The "{PK}" placeholder is later replaced with this record's key, and any
            ' RedirectStyle on the request is carried to the target page.
            Dim url As String = "../Applications/Show-Applications.aspx?Applications={PK}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim errorMessage As String = ""
            Try
                DbUtils.StartTransaction

                ' The URL goes through the row first, filling placeholders from this record, then
                ' through the page, filling any page-level expressions left over.
                url = ModifyRedirectUrl(url, "", True)


                url = Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception
                ' On failure the transaction is rolled back, the page is flagged in error and the
                ' message is alerted, and the redirect is cancelled.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            ' The redirect runs after Finally, so the transaction has already ended when
            ' Response.Redirect ends the response.
            If shouldRedirect Then
                ' This flag is set just before leaving, so control values are stored in session
                ' for the return trip.
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub


        '  event handler for LastName.Click
        Public Overridable Sub LastName_Click(ByVal sender As Object, ByVal args As EventArgs)

            ' Same flow as Photo_Click, so clicking the name or the photo opens the same detail
            ' page.
            Dim url As String = "../Applications/Show-Applications.aspx?Applications={PK}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim errorMessage As String = ""
            Try
                DbUtils.StartTransaction

                url = ModifyRedirectUrl(url, "", True)


                url = Page.ModifyRedirectUrl(url, "", True)

            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

            If shouldRedirect Then
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub


        ''' <summary>
        ''' Expressions are resolved by the page, with this row passed as the control that supplies
        ''' the record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, _
            ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Uses this row's own EvaluateExpressions, so includeSession decides which base overload
        ''' fills the URL.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, _
            ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            ' Replace the PK with the info from this record
            Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function


        ''' <summary>
        ''' A failure in GetRecord is swallowed. A missing record is an error only when the URL has
        ''' a "{" placeholder to fill, so "../a.aspx" passes through even with no record, while
        ''' "../a.aspx?x={PK}" throws the localized message.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, _
            ByVal bEncrypt As Boolean) As String


            Dim rec As ApplicationsRecord = Nothing
            Try
                rec = GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)

        End Function
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, _
            ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

            Dim rec As ApplicationsRecord = Nothing
            Try
                rec = GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, False is passed as the extra last argument of the base
            ' overload; otherwise the four-argument form is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt, False)
            End If

        End Function
        ''' <summary>
        ''' Prefers the bound record, then looks one up by key. An empty-string key is not Nothing,
        ''' so a lookup is still attempted, unlike in LoadData. With neither a record nor a key, a
        ''' localized error is thrown.
        ''' </summary>
        Public Overridable Function GetRecord() As ApplicationsRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing Then
                Return ApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty Hashtable, so readers never see Nothing unless it is set to Nothing.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable

        ''' <summary>
        ''' Kept in view state under a fixed name so the record key survives postbacks between
        ''' DataBind and LoadData or Delete.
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
        ''' The getter casts the base class's stored record, so the field must hold an
        ''' ApplicationsRecord or Nothing.
        ''' </summary>
        Public Property DataSource() As ApplicationsRecord
            Get
                Return CType(MyBase._DataSource, ApplicationsRecord)
            End Get
            Set(ByVal value As ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Carried across postbacks through SaveViewState and LoadViewState.
        ''' </summary>
        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

        ''' <summary>
        ''' Held only on this instance and not saved to view state, so it starts at zero on each
        ''' request unless set again.
        ''' </summary>
        Private _TotalPages As Integer

        Public Property TotalPages As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = value
            End Set
        End Property


        Private _PageIndex As Integer

        Public Property PageIndex As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean

        Public Property DisplayLastPage As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

#Region "Helper Properties"

        ''' <summary>
        ''' Each access searches the child controls by ID and casts the match to a LinkButton.
        ''' </summary>
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.LinkButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.LinkButton)
            End Get
        End Property

        Public ReadOnly Property Photo() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

#End Region

#Region "Utility Functions"

        ''' <summary>
        ''' Typed view of the hosting page; the cast fails if the control is placed on a page that
        ''' does not derive from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region


#End Region


    End Class


End Namespace
