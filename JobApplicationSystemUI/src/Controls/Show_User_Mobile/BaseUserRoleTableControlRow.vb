' Shows one UserRole record as a row on a mobile user page, with a RoleID label and a view button
' that redirects to that record's detail page. At PreRender, inside a transaction, the row reloads
' its record using RecordUniqueId, which is kept in view state, and rebinds when the page is
' refreshed or the DataChanged or ResetData flag is set. DataBind fills the label and refreshes
' RecordUniqueId and IsNewRecord from the bound record. SaveData and Delete write through
' BaseUserRoleTable and raise DataChanged and ResetData on the parent UserRoleTableControl. Every
' EvaluateFormula overload funnels into the six-argument version, and redirect URLs are expanded
' against the current record, which must exist whenever the URL contains "{".
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Ciloci.Flee
Imports Ciloci.Flee.CalcEngine
Imports BaseClasses.Data

#End Region


Namespace Controls.Show_User_Mobile


Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Delegate bound to this instance's EvaluateFormula overload that matches the delegate's
        ''' signature, so a data source can call back into the row to evaluate formulas against it.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

            ' To customize, override this method in UserRoleTableControlRow.
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Dynamically added handlers are not kept across postbacks, so the click handler is
            ' attached again on every Load. The button is located by FindControlRecursively, so it
            ' must exist in the row template.
            AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
             
            ' to customize put your own code in UserRoleTableControlRow.CustomControlLoad procedure instead of here 
        End Sub

#End Region

#Region "Public Methods"

        Overridable Sub LoadData()
            ' A missing or whitespace-only id means no stored row, so a new unsaved UserRoleRecord
            ' is bound instead of fetching one.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New UserRoleRecord()
            End If
        End Sub

        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Runs after the base bind, so values saved to session for this row are discarded
            ' before the labels are refilled.
            Me.ClearControlsFromSession()

            ' With no record the labels keep whatever text they already had.
            If Me.DataSource Is Nothing Then
                Return
            End If
             
            Me.SetRoleID()
            Me.SetViewRowButton()
             
            ' to customize put your own code in UserRoleTableControlRow.DataBindCustom procedure instead of here 

            Me.IsNewRecord = True
            ' check if record is not new
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                ' get the record id from the current DataSource
                If Not Me.DataSource.GetID Is Nothing Then
                    ' Storing the key as XML in RecordUniqueId, which lives in view state, lets
                    ' LoadData, GetRecord and Delete find the same row again on a later postback.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If
            Dim shouldApplySecurity As Boolean = False
            
        End Sub

        Public Overridable Sub SetRoleID()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RoleIDSpecified Then
                Dim formattedValue As String = ""
                ' When RoleID is an expandable foreign key with Display As turned on, the label
                ' shows the related record's display text from GetDFKA. If that lookup returns
                ' Nothing, it falls back to the formatted raw value. Otherwise the raw value's
                ' ToString is shown.
                Dim isExpandableForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.RoleID)
                If isExpandableForeignKey AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then
                    'applying Display As for Edit Box control
                    formattedValue = BaseUserRoleTable.GetDFKA(Me.DataSource.RoleID.ToString(), UserRoleTable.RoleID, Nothing)
                    If formattedValue Is Nothing Then formattedValue = Me.DataSource.Format(UserRoleTable.RoleID)
                Else
                    formattedValue = Me.DataSource.RoleID.ToString()
                End If
                'Encode the content to be displayed in the browser
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Runs only when the text lacks "<" or lacks ">", which after HtmlEncode
                        ' is the usual case. It appends <wbr/> after every HTML comment, tag,
                        ' entity or run of 11 non-space characters so long values can wrap on a
                        ' narrow screen. For example, "ABCDEFGHIJKLMN" becomes
                        ' "ABCDEFGHIJK<wbr/>LMN", and "&amp;" becomes "&amp;<wbr/>".
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.RoleID.Text = formattedValue
            Else
                ' Used when there is no record or RoleID was never specified, so the label shows
                ' the column's default value, formatted.
                Me.RoleID.Text = UserRoleTable.RoleID.Format(UserRoleTable.RoleID.DefaultValue)
            End If
            ' A blank label becomes &nbsp; so the cell still renders with height.
            If Me.RoleID.Text Is Nothing OrElse Me.RoleID.Text.Trim = "" Then
                Me.RoleID.Text = "&nbsp;"
            End If
            ' to customize, go to UserRoleTableControlRow.SetRoleID
        End Sub

        ''' <summary>
        ''' Reuses the evaluator passed in, or creates one. Its Variables are cleared first, so
        ''' anything already set on a passed-in evaluator is replaced by the supplied dictionary.
        ''' The data source defaults to this row's record. The result is "" for Nothing, the
        ''' formatted value, or plain ToString.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            Dim val As Object
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            e.Variables.Clear()
            If variables IsNot Nothing Then
                Dim iter As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While iter.MoveNext()
                    e.Variables.Add(iter.Current.Key, iter.Current.Value)
                End While
            End If
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            val = e.Evaluate(formula)
            ' A formula that yields Nothing renders as an empty string rather than failing.
            If val Is Nothing Then
                Return ""
            Else
                If Not String.IsNullOrEmpty(format) Then
                    ' Formatting is left to the formula when it already calls Format(. For
                    ' example, format "c" with formula "=Price" goes through
                    ' BaseFormulaUtils.Format, while "=Format(Price, 'c')" returns val.ToString()
                    ' unchanged. An empty formula with a format set is also formatted.
                    If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                        Return BaseFormulaUtils.Format(val, format)
                    End If
                End If
                Return val.ToString()
            End If
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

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

        Overridable Sub RegisterPostback()

            ' To customize, override this method in UserRoleTableControlRow.
            ' Don't call base method. 
        End Sub

        ''' <summary>
        ''' Order matters. The record is reloaded, then tied to the parent user, then validated and
        ''' filled from the UI, and only then saved. A missing parent control or parent record
        ''' throws before anything is written.
        ''' </summary>
        Overridable Sub SaveData()
            LoadData()
            ' Get reference to parent
            Dim parentTableControlRecordControl As UserRecordControl = DirectCast(Me.Page.FindControlRecursively("UserRecordControl"), UserRecordControl)
            If Not IsNothing(parentTableControlRecordControl) AndAlso IsNothing(parentTableControlRecordControl.DataSource) Then
                parentTableControlRecordControl.LoadData()
            End If
            If Not IsNothing(parentTableControlRecordControl) AndAlso Not IsNothing(parentTableControlRecordControl.DataSource) Then
                 ' Copies the parent's UserId0 into this row, linking the role record to the user
                 ' being shown.
                 Me.DataSource.UserId0 = parentTableControlRecordControl.DataSource.UserId0
            Else
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If

            Me.Validate()
            Me.GetUIData()
            ' The record is saved, and the parent table flagged, only when some field actually
            ' differs. Because GetRoleID reads nothing back, UserId0 is the only value this method
            ' itself assigns.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If
            ' The row's own flags are set even when nothing was saved, so PreRender reloads and
            ' rebinds it.
            Me.DataChanged = True
            Me.ResetData = True

            ' to customize put your own code in UserRoleTableControlRow.SaveDataCustom procedure instead of here 

        End Sub

        ''' <summary>
        ''' RoleID is a display-only label, so collecting UI data reads no value into the record.
        ''' </summary>
        Overridable Sub GetUIData()

             
            Me.GetRoleID()

             
            ' to customize, put your own code in UserRoleTableControlRow.GetUIDataCustom procedure instead of here 

        End Sub

        Overridable Sub GetRoleID()

            ' for the RoleID field, the Data Value is obtained from the DataSource by the SetRoleID method
            ' rather than here.

        End Sub

        ''' <summary>
        ''' Always returns Nothing, so the row adds no filter of its own.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause

            Dim hasFilters As Boolean = False
            Dim hasSelection As Boolean = False

            ' to customize, put your own code in UserRoleTableControlRow.CreateWhereClauseCustom procedure instead of here 

            Return Nothing
        End Function

        Public Overridable Sub Validate()

            ' Check for a custom validation
            ' To customize, modify the UserRoleTableControlRow.ValidateCustom procedure

        End Sub

        Public Overridable Sub Delete()

            ' A record that was never stored has no row to delete, so the method returns quietly.
            If Me.IsNewRecord = True Then
                Return
            End If

            ' Rebuilds the primary key from the XML string that DataBind stored in RecordUniqueId.
            Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

            BaseUserRoleTable.DeleteRecord(pk)

            ' Flags the parent UserRoleTableControl so that it knows its data changed and should
            ' be reset after the deletion.
            DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            DirectCast(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True

            ' to customize put your own code in UserRoleTableControlRow.DeleteCustom procedure instead of here 

        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

            ' Loading and binding run inside a transaction whose EndTransaction sits in Finally,
            ' so it runs even when binding throws. Errors are shown to the user as a script alert
            ' instead of propagating.
            Try
                ' Bind data to the controls
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Rebinding is skipped when the page already has an error, so the values the user
                ' sees are left in place. Otherwise the row reloads on a page refresh or when a
                ' save or delete set its flags.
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

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Restores the values written by SaveViewState. Missing or blank entries are ignored,
            ' so the current defaults stay. The stored text is "True" or "False" from
            ' Boolean.ToString, which Boolean.Parse reads back.
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
             
        End Sub

        Protected Overrides Function SaveViewState() As Object

             
            ' Written into ViewState before the base call, so both values are included in the
            ' state that the call returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
             
            Return MyBase.SaveViewState()
        End Function

        Private _PreviousUIData As System.Collections.Hashtable = New Hashtable()

        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                _PreviousUIData = value
            End Set
        End Property

        Overridable Sub SetViewRowButton()

        End Sub

        Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' The {PK} token is left in the URL for EvaluateExpressions to fill from this row's
            ' record. A RedirectStyle value on the current request is carried over to the target
            ' page.
            Dim url As String = "../UserRole/Show-UserRole-Mobile.aspx?UserRole={PK}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

            Dim inRecBeforeClick As Boolean = True
            Dim errMessage As String = ""        
            Try

                DbUtils.StartTransaction
                ' Call ModifyRedirectURL for cross page control usage
                url = ModifyRedirectUrl(url, "", True)
                url = Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                ' If expansion fails, the transaction is rolled back, the page is marked as having
                ' an error, and inRecBeforeClick being False prevents the redirect.
                Me.Page.RollBackTransaction(sender)
                inRecBeforeClick = False
                Me.Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' The redirect happens after the Try block and its EndTransaction. That way the
            ' ThreadAbortException that Response.Redirect raises when it ends the response is not
            ' caught and reported as an error.
            If inRecBeforeClick Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        Public Property RecordUniqueId() As String
            Get
                ' Kept in view state, so the record's key survives postbacks. The value is the XML
                ' form produced by KeyValue.ToXmlString.
                Return CType(Me.ViewState("BaseUserRoleTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseUserRoleTableControlRow_Rec") = value
            End Set
        End Property

        Public Shadows Property DataSource() As UserRoleRecord
            Get
                ' A typed view over the base class's _DataSource. DirectCast throws if a record of
                ' any other type was stored there.
                Return DirectCast(MyBase._DataSource, UserRoleRecord)
            End Get
            Set(ByVal value As UserRoleRecord)
                MyBase._DataSource = value
            End Set
        End Property

        
        Private _checkSum As String
        ''' <summary>
        ''' Only carried through view state by SaveViewState and LoadViewState. Nothing here
        ''' computes or checks it.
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
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property
        Private _PageIndex As Integer 
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property
        Private _DisplayLastPage as Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property
#End Region

#Region "Helper Properties"

        Public ReadOnly Property RoleID() As System.Web.UI.WebControls.Label
            Get
                ' Each access searches the control tree again, and returns Nothing if the template
                ' has no control with this ID.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
#End Region

#Region "Base Class Overrides"

        Public Overrides Function ModifyRedirectURL(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            ' Hands the expansion to the page, passing this row so that tokens can be resolved
            ' against it.
            ModifyRedirectURL = Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectURL(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            ModifyRedirectURL = EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        ''' <summary>
        ''' Errors from GetRecord are swallowed, so a record that cannot be loaded counts as absent.
        ''' A URL with no "{", such as "../Home.aspx", is still expanded without a record. A URL
        ''' like "...?UserRole={PK}" with no record throws the resource error instead.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim currentRecord as UserRoleRecord = Nothing
            try
                currentRecord = Me.GetRecord()
            catch ex as Exception
            End try
            If (Not currentRecord Is Nothing OrElse url.IndexOf("{") < 0) Then
                Return EvaluateExpressions(url, arg, currentRecord, bEncrypt)
            End If
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            Dim currentRecord as UserRoleRecord = Nothing
            try
                currentRecord = Me.GetRecord()
            catch ex as Exception
            End try
            If (Not currentRecord Is Nothing OrElse url.IndexOf("{") < 0) Then
                ' The includeSession flag picks the overload. True uses the four-argument form,
                ' and False passes False explicitly as a fifth argument.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, currentRecord, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, currentRecord, bEncrypt, False)
                End If                
            End If
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End Function

        ''' <summary>
        ''' Prefers the record already bound, and otherwise fetches it by RecordUniqueId. Unlike
        ''' LoadData, it does not skip an id that is blank after trimming. It returns Nothing only
        ''' when there is neither a record nor an id.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRoleRecord
            If (Not Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If
            If (Not Me.RecordUniqueId Is Nothing) Then
                Return BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return Nothing
        End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Narrows the base Page to BaseApplicationPage. CType throws if the row is hosted
                ' on any other page type.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class

End Namespace
