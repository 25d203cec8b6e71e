' Binds one department row of the departments table shown on the positions page. LoadData fetches
' the record by the key kept in view state, or starts an empty one. DataBind then fills the name
' literal and the photo and wires the selection checkbox. On PreRender the row reloads and rebinds
' inside a database transaction whenever the page is refreshed or the row was flagged as changed
' or reset. SaveData and Delete write through DepartmentsTable and flag both the row and its
' parent DepartmentsTableControl so that they rebind. EvaluateFormula and EvaluateExpressions
' resolve formulas and URL templates against the current record.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_Positions

#Region "Section 1: Do not modify this section."

Public Class BaseDepartmentsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Delegate bound to this row's EvaluateFormula, so whoever holds it can evaluate formulas
        ''' in the context of this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty table rather than Nothing, so readers of PreviousUIData can index it
        ''' without a null check.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()


        ''' <summary>
        ''' Kept in ViewState so the record key survives postbacks. LoadData, GetRecord and Delete
        ''' all rebuild the record from this XML key string.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseDepartmentsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseDepartmentsTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the record only for the current request and is not saved in view state, which is
        ''' why LoadData refetches it before each rebind or save.
        ''' </summary>
        Public Property DataSource() As DepartmentsRecord
            Get
                Return CType(Me._DataSource, DepartmentsRecord)
            End Get
            Set(ByVal value As DepartmentsRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Round-tripped through view state by SaveViewState and LoadViewState rather than through
        ''' a ViewState-backed property.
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
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields that nothing here saves, so
        ''' they reset on each request.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#Region "Previous Data Handlers"

#End Region

#Region "Control Properties."

        ''' <summary>
        ''' Each control property searches the row's control tree recursively on every access. It
        ''' returns Nothing when the template has no control with that ID, and the Set and Get
        ''' methods dereference the result without checking.
        ''' </summary>
        Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), System.Web.UI.WebControls.Image)
            End Get
        End Property

        Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property


#End Region

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' The handler is attached on every Load because event wiring added with AddHandler
            ' does not persist across postbacks.
            AddHandler Me.SelectRow1.CheckedChanged, AddressOf SelectRow1_CheckedChanged

        End Sub

        Public Overridable Sub LoadData()
            ' A blank key counts as missing. For example, an id of "  " falls through to a fresh
            ' empty DepartmentsRecord instead of a table lookup.
            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
                Me.DataSource = DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

            Me.DataSource = New DepartmentsRecord()
        End Sub

        Public Overrides Sub DataBind()
            ' Runs the base binding and clears session-held control values before anything here
            ' reads DataSource. A Nothing DataSource leaves every control unset.
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            If Me.DataSource Is Nothing Then
                Return
            End If

            SetName()
            SetNameLabel()
            SetPhoto1()

            ' Defaults to a new record, and only a record that already exists in the database
            ' flips this to False and refreshes RecordUniqueId from its ID.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                If Me.DataSource.GetID() IsNot Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            ' Runs last so that RecordUniqueId holds the just-bound record's key when it is
            ' embedded in the checkbox script.
            RegisterRowForHiddenVariableSelection()
        End Sub

        ''' <summary>
        ''' Gives the checkbox an onclick call to the client function AddRemoveValuesForMTM. The
        ''' call carries the checkbox ID, the parent table's add and remove hidden fields, and a
        ''' "rowKey;parentKey" pair. The parent key comes from the page's PositionsRecordControl
        ''' when that record already exists, so an unsaved position yields a value such as "rowKey;"
        ''' with nothing after the semicolon.
        ''' </summary>
        Public Overridable Sub RegisterRowForHiddenVariableSelection()
            Dim addValues As System.Web.UI.HtmlControls.HtmlInputHidden
            Dim parentTable As DepartmentsTableControl
            Dim parentId As String
            Dim recordControl As PositionsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "PositionsRecordControl"), PositionsRecordControl)
            parentId = ""
            If Not IsNothing(recordControl) AndAlso Not IsNothing(recordControl.GetRecord()) AndAlso recordControl.GetRecord().IsCreated Then
                parentId = recordControl.GetRecord().GetID().ToXmlString()
            End If
            parentTable = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl)
            addValues = CType(parentTable.FindControl("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
            Dim removeValues As System.Web.UI.HtmlControls.HtmlInputHidden = CType(parentTable.FindControl("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
            Me.SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" & Me.SelectRow1.ClientID & "','" & addValues.ClientID & "','" & removeValues.ClientID & "', '" & Me.RecordUniqueId & ";" & parentId & "');"
        End Sub

        Public Overridable Sub SetName()
            ' Uses the record's formatted name, HTML-encoded, when the field is set, and otherwise
            ' the column's formatted default value.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.NameSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(DepartmentsTable.Name)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Name.Text = formattedValue
            Else
                Me.Name.Text = DepartmentsTable.Name.Format(DepartmentsTable.Name.DefaultValue)
            End If

            ' An empty or whitespace result becomes a non-breaking space so the cell still renders
            ' content.
            If Me.Name.Text Is Nothing OrElse Me.Name.Text.Trim() = "" Then
                Me.Name.Text = "&nbsp;"
            End If
        End Sub

        Public Overridable Sub SetPhoto1()
            ' With a photo present, the image gets rollover handlers that call
            ' PageMethods.GetImage. The table name, record ID and column name are each encrypted
            ' by the page before being placed in the script. Without a photo, the image is simply
            ' hidden.
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified Then
                Me.Photo1.Attributes.Add("onclick", "gPersist=true;")
                Me.Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                Dim columnName As String = HttpUtility.HtmlEncode(DepartmentsTable.Photo.Name)
                If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                    columnName = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
                End If
                Me.Photo1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & _
                    Me.Page.Encrypt("Departments", True) & "\"", \""" & _
                    Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()), True) & "\"", \""" & _
                    Me.Page.Encrypt("Photo", True) & "\"", \""" & _
                    BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(columnName.Substring(0, columnName.Length)) & "\"", \""" & _
                    Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & _
                    "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                ' The image URL is built by the record from the photo column, using the encrypted
                ' table, column and XML record key, so it matches the rollover's encrypted
                ' arguments.
                Me.Photo1.ImageUrl = Me.DataSource.FormatImageUrl(DepartmentsTable.Photo, Me.Page.Encrypt("Departments", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)
                Me.Photo1.Visible = True
            Else
                Me.Photo1.Visible = False
            End If
        End Sub

        Public Overridable Sub SetNameLabel()
        End Sub

        ''' <summary>
        ''' Central overload that every shorter EvaluateFormula overload calls. It creates an
        ''' evaluator when none is passed and clears its variables before copying in the supplied
        ''' ones, so values from an earlier evaluation never leak in. A Nothing record argument
        ''' falls back to this row's DataSource.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()

            Dim resultObj As Object

            If variables IsNot Nothing Then
                Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            resultObj = e.Evaluate(formula)
            ' A Nothing result from the evaluator becomes an empty string rather than Nothing.
            If resultObj Is Nothing Then
                Return ""
            End If

            ' The format string is applied only when the formula does not format itself. For
            ' example, formula "Salary" with format "C" goes through BaseFormulaUtilsGEN.Format,
            ' while "Format(Salary, ...)" returns its own text unchanged.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(resultObj, format)
            End If

            Return resultObj.ToString()
        End Function

        ''' <summary>
        ''' The remaining overloads fill in defaults: no record (so DataSource is used), no format,
        ''' no variables, includeDS True, and a new evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' The order matters: reload the stored record, validate, then copy UI values into it. A
        ''' save happens, and the parent table is flagged to rebind, only when a value actually
        ''' changed, but the row itself is always flagged for reload.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()
            Me.Validate()
            Me.GetUIData()

            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True
            End If

            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            GetName()
        End Sub

        Public Overridable Sub GetName()
        End Sub

        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        Public Overridable Sub Validate()
        End Sub

        Public Overridable Sub Delete()
            ' A row that was never saved has no stored key to delete, so it is left alone.
            If Me.IsNewRecord Then
                Return
            End If

            ' Rebuilds the primary key from the XML string stored by DataBind.
            Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
            DepartmentsTable.DeleteRecord(pkValue)

            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' All reload and rebind work runs inside one transaction that is always closed in Finally.
        ''' Nothing is reloaded when the page already shows an error, which keeps the user's entered
        ''' values visible. Any exception is shown to the user as a script alert instead of
        ''' propagating.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                BaseClasses.Utils.DbUtils.StartTransaction()

                Me.RegisterPostback()

                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction()
            End Try
        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Restores IsNewRecord and CheckSum saved as strings by SaveViewState. Missing or blank
        ''' entries leave the current values untouched, and Boolean.Parse expects the "True"/"False"
        ''' text written there.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecordText As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If

            Dim checkSumText As String = CType(Me.ViewState("CheckSum"), String)
            If checkSumText IsNot Nothing AndAlso checkSumText.Trim() <> "" Then
                Me.CheckSum = checkSumText
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These values are written before MyBase.SaveViewState so they are included in the
            ' saved state.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Protected Overridable Sub SelectRow1_CheckedChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Records in session that a row selection changed. Only the flag is stored, not which
            ' row changed.
            HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
        End Sub

#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Shadows the base Page so members of the application page, such as Encrypt and
        ''' GetResourceValue, can be called without casting at each use.
        ''' </summary>
        Public Overloads ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property

#End Region


#Region "Helper Functions"

        ''' <summary>
        ''' The three-argument form lets the page evaluate the URL with this row as context. The
        ''' four-argument form uses this row's own EvaluateExpressions so the includeSession choice
        ''' is honored.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing
            ' A failure to get the record is swallowed here, and only URLs containing "{"
            ' placeholders, which need record data, turn a missing record into an error. A URL
            ' such as "Page.aspx" is still evaluated with a Nothing record.
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            ' When includeSession is False, the extra False argument selects the overload that
            ' leaves session values out.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

        ''' <summary>
        ''' Prefers the record already loaded, then falls back to a lookup by RecordUniqueId. Unlike
        ''' LoadData, an empty but non-null key still goes to the lookup. When neither a record nor
        ''' a key exists, it throws a localized error.
        ''' </summary>
        Public Overridable Function GetRecord() As DepartmentsRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            ElseIf Not Me.RecordUniqueId Is Nothing Then
                Return DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
            End If
        End Function


#End Region

End Class
#End Region

#Region "Section 2: Modify the DataBind and SetControl Handlers."

Public Class DepartmentsTableControlRow
        Inherits BaseDepartmentsTableControlRow

    End Class
#End Region

End Namespace
