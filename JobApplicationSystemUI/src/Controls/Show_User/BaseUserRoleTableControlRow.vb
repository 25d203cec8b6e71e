' Shows one user-role record as a row in the user-role table of the user display page. The row
' shows the role as a link and offers edit and delete image buttons. During pre-render, inside a
' transaction, LoadData fetches the record by the key kept in view state and DataBind shows it
' again. This happens when the page was refreshed or the DataChanged or ResetData flag is set.
' SaveData and Delete write through BaseUserRoleTable, then set DataChanged and ResetData on the
' enclosing UserRoleTableControl so the whole table reloads too. Link and button clicks fill the
' braced placeholders in a target URL from this row's record and then redirect.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data



#End Region

  
Namespace Controls.Show_User


#Region "Section 1: Do not modify this section."

Public Class BaseUserRoleTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Exposes this row's EvaluateFormula as a
        ''' BaseClasses.Data.DataSource.EvaluateFormulaDelegate; the overload bound is the one whose
        ''' parameter list matches that delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#Region "Event Handlers"

        ' To customize, override this method in UserRoleTableControlRow.
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        End Sub

        ' To customize, override this method in UserRoleTableControlRow.
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' If the user cancels the browser confirm box, the script returns false, so the image
            ' button does not post back and DeleteRowButton_Click never runs.
            DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

            ' Handlers are attached on every Load because ASP.NET does not persist event wiring
            ' across postbacks; without this the server click events would not reach these
            ' methods.
            AddHandler DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler EditRowButton.Click, AddressOf EditRowButton_Click
            AddHandler RoleID.Click, AddressOf RoleID_Click

        End Sub

        ''' <summary>
        ''' Picks the record to bind. A non-blank stored key fetches the existing UserRoleRecord
        ''' through BaseUserRoleTable. A Nothing or whitespace-only key gives a fresh
        ''' UserRoleRecord, which DataBind then judges by its IsCreated flag.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not RecordUniqueId Is Nothing AndAlso RecordUniqueId.Trim() <> "" Then
                Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Else
                Me.DataSource = New UserRoleRecord
            End If
        End Sub

        ' Populate the UI controls.
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Clears control values saved to session for this row before the fields are set from
            ' the record; the click handlers ask the page to save such values just before
            ' redirecting.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Leaving here skips the IsNewRecord and RecordUniqueId updates below, so both
                ' keep their previous values.
                Return
            End If

            ' For each field, check to see if a value is specified.  If a value is specified,
            ' then format the value for display.  If no value is specified, use the default value (formatted).

            SetRoleID()
            ' SetRoleIDLabel is empty in this class, so RoleIDLabel is untouched unless a subclass
            ' overrides it.
            SetRoleIDLabel()

            ' The following code should be added after all field initializations in the DataBind() method.
            Me.SetDeleteRowButton()
            Me.SetEditRowButton()

            ' The following code should be added after all DataBind() code.

            IsNewRecord = True
            ' A record counts as existing only when it reports IsCreated. Its key is then
            ' serialized with ToXmlString into RecordUniqueId, which lives in view state and is
            ' read back by LoadData, GetRecord and Delete on later postbacks.
            If Me.DataSource.IsCreated Then
                IsNewRecord = False

                If Not (Me.DataSource.GetID() Is Nothing) Then
                    RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            Dim IsPPEP As Boolean = False
        End Sub

        ''' <summary>
        ''' Produces the link text in one of three ways. If the FK is expandable and display-as
        ''' applies, GetDFKA supplies the text, falling back to DataSource.Format when it returns
        ''' Nothing. Otherwise the raw value is used, e.g. RoleID 5 gives text "5" and tooltip "Go
        ''' to 5". When RoleID is not specified, the column's formatted default is used and the
        ''' tooltip is left as it was.
        ''' </summary>
        Public Overridable Sub SetRoleID()

            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RoleIDSpecified Then

                Dim dfkaRoleID As String = ""
                Dim isExpandableFK As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)

                If isExpandableFK AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                    dfkaRoleID = BaseUserRoleTable.GetDFKA(Me.DataSource.RoleID.ToString(), BaseUserRoleTable.RoleID, Nothing)
                    If dfkaRoleID Is Nothing Then
                        dfkaRoleID = DataSource.Format(BaseUserRoleTable.RoleID)
                    End If
                Else
                    dfkaRoleID = Me.DataSource.RoleID.ToString()
                End If
                ' LinkButton.Text is rendered as markup, so the value is HTML-encoded here; the
                ' tooltip is built from the unencoded value with any "<wbr/>" break hints removed,
                ' e.g. "Admin<wbr/>istrator" becomes "Go to Administrator".
                Me.RoleID.Text = HttpUtility.HtmlEncode(dfkaRoleID)
                Me.RoleID.ToolTip = "Go to " & dfkaRoleID.Replace("<wbr/>", "")

            Else

                ' Only the text is set in this branch; RoleID.ToolTip keeps whatever value it
                ' already had.
                RoleID.Text = BaseUserRoleTable.RoleID.Format(BaseUserRoleTable.RoleID.DefaultValue)

            End If
                
        End Sub
        Public Overridable Sub SetRoleIDLabel()
        End Sub


        ''' <summary>
        ''' Every shorter overload forwards here. When no evaluator is passed, a new one is created.
        ''' The given variables are copied in and the formula is run against dataSourceForEvaluate,
        ''' or this row's record when that is Nothing. A Nothing result becomes an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then

                e = New FormulaEvaluator()

            End If
            ' Clears variables left on a caller-supplied evaluator before copying the new ones in;
            ' keys from an IDictionary are unique, so Add cannot meet a duplicate after the Clear.
            e.Variables.Clear()

            If (Not variables Is Nothing) Then

                Dim enumerator As IEnumerator(Of Global.System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()

                While enumerator.MoveNext()

                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)

                End While
            End If

            If (dataSourceForEvaluate Is Nothing) Then

                e.DataSource = Me.DataSource
            Else

                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim obj As Object = e.Evaluate(formula)

            If (obj Is Nothing) Then

                Return ""
            End If

            If String.IsNullOrEmpty(format) = False Then

                ' The format is applied only when the formula does not already call Format(
                ' itself, so the value is not formatted twice; an empty formula also takes this
                ' path.
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then

                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(obj, format)
                End If
            End If

            Return obj.ToString()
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


        ''' <summary>
        ''' Lets a caller reuse one evaluator across calls; any variables it held are replaced by
        ''' the ones passed here.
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


        ' To customize, override this method in UserRoleTableControlRow.
        Public Overridable Sub RegisterPostback()
        End Sub

        ' This method gets the data from the page and populates the record.
        ' To customize, override this method in UserRoleTableControlRow.
        Public Overridable Sub SaveData()
            ' Load data from the database.  It is important to do this so that
            ' any values that were not specified on the page have their original values.

            LoadData()

            ' Parent Table in ParentRecord Rel

            Dim parentUserRecordControl As UserRecordControl = CType(Me.Page.FindControlRecursively("UserRecordControl"), UserRecordControl)
            ' Finds the user record control anywhere on the page and loads its data if it is not
            ' yet bound. If it is still missing or unbound, the save stops with the resource error
            ' before anything is written.
            If Not (IsNothing(parentUserRecordControl)) AndAlso IsNothing(parentUserRecordControl.DataSource) Then
                parentUserRecordControl.LoadData()
            End If
            If (IsNothing(parentUserRecordControl) OrElse IsNothing(parentUserRecordControl.DataSource)) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If

            ' Copies the parent's UserId0 onto this row, so the saved user-role record refers to
            ' the user that UserRecordControl shows.
            Me.DataSource.UserId0 = parentUserRecordControl.DataSource.UserId0

            
            ' Validate and GetRoleID do nothing in this class, so the only value set before the
            ' IsAnyValueChanged check is UserId0.
            Validate()

            GetUIData()

            If (Me.DataSource.IsAnyValueChanged) Then
                Me.DataSource.Save()
                ' Setting these flags on the enclosing table control makes it reload and rebind,
                ' so the saved row shows up in the table.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If

            ' The row's own flags are set even when nothing was saved, so its PreRender still
            ' reloads and rebinds.
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
          Me.GetRoleID()
        End Sub
       
        Public Overridable Sub GetRoleID()
        ' There is no code to get the RoleID because the UI control/s are Unbound.
        End Sub
      


    ' Create a where clause for the filters specified.
    Public Overridable Function CreateWhereClause() As WhereClause
            Dim hasFilters As Boolean = False
            Dim hasParentFilters As Boolean = False

            ' Returns Nothing, so the row adds no filter of its own.
            Return Nothing

    End Function

        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' A new row has no stored key, so there is nothing to delete. Otherwise the key is parsed
        ''' back from the XML in RecordUniqueId, the record is deleted, and the table control is
        ''' flagged to reload.
        ''' </summary>
        Public Overridable Sub Delete()

            ' Make sure the record is not a newly added record.
            If IsNewRecord Then
                Return
            End If

            ' If this is not a new record.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            BaseUserRoleTable.DeleteRecord(pkValue)
            
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Skipped when ErrorOnPage is set, as the click handlers do on failure. Otherwise
                ' the row reloads only for a page refresh or when DataChanged or ResetData is set.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load data from the database.
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                ' Exceptions become a browser alert instead of propagating, and EndTransaction in
                ' Finally always closes the transaction that was opened.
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
        ''' Restores the two values that SaveViewState writes. A missing or blank entry leaves the
        ''' current value in place, and Boolean.Parse reads the "True" or "False" text that ToString
        ''' wrote.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim newRecordFlag As String = CType(ViewState("IsNewRecord"), String)
            If Not newRecordFlag Is Nothing AndAlso (newRecordFlag.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(newRecordFlag)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso (myCheckSum.Trim <> "") Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object

            ' Written before MyBase.SaveViewState runs, so both entries are included in the state
            ' that call returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetDeleteRowButton()

        End Sub
        Public Overridable Sub SetEditRowButton()

        End Sub


'To customize, override this method in UserRoleTableControlRow.
Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
  Try
    
    ' Enclose all database retrieval/update code within a Transaction boundary
    DbUtils.StartTransaction
    ' The refresh check stops a browser resubmit of the same postback from running the delete
    ' again.
    If (Not Me.Page.IsPageRefresh) Then
      
      Me.Delete()
        
    End If
    Me.Page.CommitTransaction(sender)
    
    
  Catch ex As Exception
    ' On failure the page rolls back, is marked ErrorOnPage, and shows the message as an alert;
    ' ErrorOnPage also stops PreRender from rebinding.
    Me.Page.RollBackTransaction(sender)
    Me.Page.ErrorOnPage = True
      
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    DbUtils.EndTransaction
  End Try
End Sub

'To customize, override this method in UserRoleTableControlRow.
Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
  ' The {PK} placeholder is filled by this row's ModifyRedirectUrl from its record with encryption
  ' requested, then the page's ModifyRedirectUrl applies page-level expressions. A RedirectStyle
  ' value from the current request is passed on, e.g. "X" appends "&RedirectStyle=X".
  Dim url As String = "../UserRole/Edit-UserRole.aspx?UserRole={PK}"
  If (Me.Page.Request("RedirectStyle") <> "") Then
    url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
  End If
  
  
  Dim shouldRedirect As Boolean = True
  Dim redirectArg As String = ""
  
  Try
    DbUtils.StartTransaction
    
    url = Me.ModifyRedirectUrl(url, "", True)
    url = Me.Page.ModifyRedirectUrl(url, "", True)
    
  Catch ex As Exception
    Me.Page.RollBackTransaction(sender)
    shouldRedirect = False
    Me.Page.ErrorOnPage = True
      
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    DbUtils.EndTransaction
  End Try
  If (shouldRedirect) Then
    ' The redirect sits outside the Try, so the ThreadAbortException that Response.Redirect(url)
    ' raises to end the response is not caught and shown as an alert.
    Me.Page.ShouldSaveControlsToSession = True
    Me.Page.Response.Redirect(url)
  End If
End Sub

'To customize, override this method in UserRoleTableControlRow.
Public Overridable Sub RoleID_Click(ByVal sender As Object, ByVal args As EventArgs)
  ' Same flow as EditRowButton_Click, but the braced token is resolved by EvaluateExpressions
  ' against this row's record to build the role page link.
  Dim url As String = "../Role/Show-Role.aspx?Role={UserRoleTableControlRow:FK:RoleUserRole}"
  If (Me.Page.Request("RedirectStyle") <> "") Then
    url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
  End If
  
  
  Dim shouldRedirect As Boolean = True
  Dim redirectArg As String = ""
  
  Try
    DbUtils.StartTransaction
    
    url = Me.ModifyRedirectUrl(url, "", True)
    url = Me.Page.ModifyRedirectUrl(url, "", True)
    
  Catch ex As Exception
    Me.Page.RollBackTransaction(sender)
    shouldRedirect = False
    Me.Page.ErrorOnPage = True
      
    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
  Finally
    DbUtils.EndTransaction
  End Try
  If (shouldRedirect) Then
    Me.Page.ShouldSaveControlsToSession = True
    Me.Page.Response.Redirect(url)
  End If
End Sub

#End Region


        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable

        ''' <summary>
        ''' Each row keeps its serialized key in its own view state, so the key survives postbacks
        ''' even though the DataSource object does not.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseUserRoleTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseUserRoleTableControlRow_Rec") = value         
            End Set
        End Property

    ''' <summary>
    ''' The CType cast means the inherited _DataSource must hold a UserRoleRecord or nothing; any
    ''' other record type makes the getter throw InvalidCastException.
    ''' </summary>
    Public Property DataSource() As UserRoleRecord
        Get
            Return CType(Me._DataSource, UserRoleRecord)
        End Get
        Set(ByVal value As UserRoleRecord)
            Me._DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Kept across postbacks only through the SaveViewState and LoadViewState round trip above.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

    ''' <summary>
    ''' These values are held in plain fields, not view state, so they start over at their defaults
    ''' on every request.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal value As Integer)
            _TotalPages = value
        End Set
    End Property
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
        End Set
    End Property
    Private _PageIndex As Integer

    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean
            
        

#Region "Helper Properties"
    ''' <summary>
    ''' Each access searches the child control tree again; nothing is cached, so code that reads
    ''' these properties repeatedly repeats the search.
    ''' </summary>
    Public ReadOnly Property DeleteRowButton As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property EditRowButton As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property

    Public ReadOnly Property RoleID As System.Web.UI.WebControls.LinkButton
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), System.Web.UI.WebControls.LinkButton)
        End Get
    End Property

    Public ReadOnly Property RoleIDLabel As System.Web.UI.WebControls.Literal
        Get
            Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property

#End Region

#Region "Helper Functions"
    
    ''' <summary>
    ''' The three-argument form goes through the page's EvaluateExpressions with this row as
    ''' context. The four-argument form uses this row's own EvaluateExpressions, which needs a
    ''' record.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    ''' <summary>
    ''' Errors from GetRecord are swallowed. A URL without "{" is evaluated even with no record,
    ''' e.g. "../Role/Show-Role.aspx". A URL with a placeholder such as "{PK}" and no record throws
    ''' the resource error instead.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
        Dim rec As UserRoleRecord = Nothing
        Try
            rec = GetRecord()
        Catch ' nothing to do 
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      
    End Function
    
    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As UserRoleRecord = Nothing
        Try
            rec = GetRecord()
        Catch ' nothing to do 
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' Passes false through only when the caller asked to leave session values out; otherwise
        ' the default overload is used.
        If Not includeSession Then
          Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
        Else
          Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End If
          
        
    End Function
    
    ''' <summary>
    ''' Prefers the already bound record and otherwise fetches by the stored key. It returns Nothing
    ''' when neither exists, which EvaluateExpressions treats as an error only for URLs with
    ''' placeholders.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRoleRecord
      If Me.DataSource IsNot Nothing Then
        Return Me.DataSource      
      End If
      
      If Me.RecordUniqueId IsNot Nothing Then
        Return BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
      End If
          
      Return Nothing
               
    End Function

    Public Overloads ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
      Get
        ' The cast throws if the row is hosted on a page that does not derive from
        ' BaseApplicationPage.
        Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
      End Get
    End Property

#End Region

End Class

#End Region

  
End Namespace
