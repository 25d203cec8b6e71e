' Shows one UserRole record as a table row, with links to its role and user, an edit popup button
' and a confirmed delete button. Control_Load wires the click handlers on every request. On
' PreRender, inside a database transaction, the row calls LoadData and then DataBind when the page
' was refreshed or the row was flagged DataChanged or ResetData. DataBind fills the links and
' stores the record key as XML in RecordUniqueId, which survives postbacks in view state and lets
' LoadData, Delete and GetRecord find the same record again. Delete and SaveData flag the parent
' UserRoleTableControl so it reloads, and redirect URLs carry {…} tokens that EvaluateExpressions
' resolves against this row's record.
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
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_UserRole_Table

Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' Lets formula code call back into this row; AddressOf binds whichever EvaluateFormula
    ''' overload matches the signature of DataSource.EvaluateFormulaDelegate.
    ''' </summary>
    Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

    ''' <summary>
    ''' Empty overridable hook for the Init stage.
    ''' </summary>
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    ''' <summary>
    ''' The onClick script returns the result of confirm(), so cancelling the dialog returns false
    ''' in the browser and no postback or server delete happens.
    ''' </summary>
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
  
        ' Setup the filter and search events.
        
        Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
        ' Handlers added with AddHandler last only for the current request, so they are attached
        ' again on each Load, which comes before ASP.NET raises postback click events.
        AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
        AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
  
        AddHandler Me.RoleID.Click, AddressOf RoleID_Click
          
        AddHandler Me.UserId0.Click, AddressOf UserId0_Click
        
    End Sub
    ''' <summary>
    ''' A RecordUniqueId that is Nothing, empty or only spaces means there is no stored record, so a
    ''' new empty UserRoleRecord is used instead of a database fetch.
    ''' </summary>
    Public Overridable Sub LoadData()
    
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        
        Me.DataSource = New UserRoleRecord()
  
    End Sub

    ''' <summary>
    ''' Base binding runs first, then the field setters fill the controls from DataSource; with no
    ''' DataSource the controls keep whatever they already held.
    ''' </summary>
    Public Overrides Sub DataBind()
        MyBase.DataBind()
        
        Me.ClearControlsFromSession()
        If Me.DataSource Is Nothing Then
            Return
        End If
        
    
        Me.SetRoleID()
        Me.SetRoleIDLabel()
        Me.SetUserId0()
        Me.SetUserIDLabel()
        
        Me.SetDeleteRowButton()
        Me.SetEditRowButton()
    
        ' IsNewRecord stays True unless the record reports IsCreated; Delete relies on this flag
        ' and skips rows that were never stored.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            
            If Not Me.DataSource.GetID() Is Nothing Then
                ' The key is kept as XML text so that Delete can rebuild it with KeyValue.XmlToKey
                ' and LoadData can pass it back to UserRoleTable.GetRecord on a later postback.
                RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If

        End If

        Dim setControlsInVisible As Boolean = False

    End Sub
    
    ''' <summary>
    ''' Chooses the link text for RoleID: lookup display text when the field is an expandable
    ''' single-column foreign key with display-as turned on, otherwise the raw value.
    ''' </summary>
    Public Overridable Sub SetRoleID()

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RoleIDSpecified Then
        
            Dim formattedValue As String = ""
    ' If the field is a foreign key then it should be possible to expand, check what to show: key or lookup
            Dim expandable As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.RoleID)
            
            If expandable AndAlso UserRoleTable.RoleID.IsApplyDisplayAs
                formattedValue = BaseUserRoleTable.GetDFKA(DataSource.RoleID.ToString(), UserRoleTable.RoleID, Nothing)
                
                ' GetDFKA can return Nothing, for example when no matching lookup row is found, so
                ' the record's own formatting of the field is the fallback.
                If formattedValue Is Nothing
                    formattedValue = Me.DataSource.Format(UserRoleTable.RoleID)
                End If
            Else
            
                formattedValue = Me.DataSource.RoleID.ToString()
                
            End If
            
            ' LinkButton.Text is written out without encoding, so the value is HTML-encoded here.
            ' The tooltip drops "<wbr/>" break hints, so "Admin<wbr/>istrator" becomes "Go to
            ' Administrator".
            Me.RoleID.Text = HttpUtility.HtmlEncode(formattedValue)
            Me.RoleID.ToolTip = "Go to " + formattedValue.Replace("<wbr/>", "")

        Else
            ' When the record has no RoleID, the field's formatted default value is shown instead.
            Me.RoleID.Text = UserRoleTable.RoleID.Format(UserRoleTable.RoleID.DefaultValue)
            
        End If
        
    End Sub
    
    ''' <summary>
    ''' Builds the UserId0 link text with the same rules as SetRoleID, using the UserId0 column for
    ''' the lookup, the encoding, the tooltip and the default.
    ''' </summary>
    Public Overridable Sub SetUserId0()

        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserId0Specified Then
        
            Dim formattedValue As String = ""
    ' If the field is a foreign key then it should be possible to expand, check what to show: key or lookup
            Dim expandable As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.UserId0)
            
            If expandable AndAlso UserRoleTable.UserId0.IsApplyDisplayAs
                formattedValue = BaseUserRoleTable.GetDFKA(DataSource.UserId0.ToString(), UserRoleTable.UserId0, Nothing)
                
                If formattedValue Is Nothing
                    formattedValue = Me.DataSource.Format(UserRoleTable.UserId0)
                End If
            Else
            
                formattedValue = Me.DataSource.UserId0.ToString()
                
            End If
            
            Me.UserId0.Text = HttpUtility.HtmlEncode(formattedValue)
            Me.UserId0.ToolTip = "Go to " + formattedValue.Replace("<wbr/>", "")

        Else
            Me.UserId0.Text = UserRoleTable.UserId0.Format(UserRoleTable.UserId0.DefaultValue)
            
        End If
        
    End Sub
    
    ''' <summary>
    ''' Empty overridable hook that DataBind calls, so a subclass can set RoleIDLabel; UserIDLabel
    ''' has a matching hook.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel()
  
  
    End Sub
  
    Public Overridable Sub SetUserIDLabel()
  
  
    End Sub
  
    
    
    ''' <summary>
    ''' Main overload. It reuses the evaluator passed in or creates one, fills its variables, points
    ''' it at a record and this control, and formats the result.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If
        ' Clearing first keeps a reused evaluator from carrying variables over from an earlier
        ' call. Because IDictionary keys are unique, the Add calls below cannot hit a duplicate
        ' key.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            For Each p As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(p.Key, p.Value)
            Next
        End If
        ' With no record passed in, formulas are evaluated against this row's own UserRoleRecord.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim result = e.Evaluate(formula)
        ' A Nothing result becomes an empty string rather than a null reference for the caller.
        If result Is Nothing Then
            Return ""
        End If
        
        If Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula does not already call Format(. With
            ' format "C", a formula such as "=Amount" is passed to BaseFormulaUtils.Format, while
            ' "=Format(Amount,'C')" is returned as is through ToString.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtils.Format(result, format)
            End If
        End If
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Each shorter overload forwards to the six-argument version, using True for includeDS and
    ''' Nothing for any argument it does not take, so a fresh evaluator is created unless one is
    ''' given.
    ''' </summary>
    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


''' <summary>
''' Empty overridable hook that PreRender calls inside its transaction, before any rebinding.
''' </summary>
Public Overridable Sub RegisterPostback()
        
    End Sub


    ''' <summary>
    ''' Order matters here. LoadData reloads the stored record, or creates a new one, so the UI
    ''' values are applied to a current copy; Validate runs before GetUIData copies control values
    ''' into it. The save happens only when some value changed.
    ''' </summary>
    Public Overridable Sub SaveData()

        Me.LoadData()
        Me.Validate()
        Me.GetUIData()
        
        If Me.DataSource.IsAnyValueChanged Then
            DataSource.Save()
            ' Flagging the containing UserRoleTableControl as changed and reset makes it reload
            ' its rows, so the saved values appear in the list.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
        End If
        ' Update the hidden fields.
        Me.DataChanged = True
        Me.ResetData = True
    End Sub

  
    Public Overridable Sub GetUIData()
        
        Me.GetRoleID()
        Me.GetUserId0()
        
    End Sub

    ''' <summary>
    ''' Empty overridable hooks that GetUIData calls; the two links are display-only here, so
    ''' nothing is copied back from them.
    ''' </summary>
    Public Overridable Sub GetRoleID()
   
    End Sub

    Public Overridable Sub GetUserId0()
   
    End Sub


    Public Overridable Function CreateWhereClause() As WhereClause
        
        Dim hasFilters As Boolean = False
        
        Return Nothing
    End Function


    ''' <summary>
    ''' Empty overridable hook that SaveData calls before reading UI data; a subclass can throw from
    ''' it to stop the save.
    ''' </summary>
    Public Overridable Sub Validate()
  
        
    End Sub

    ''' <summary>
    ''' A row never stored has no key to delete, so it returns at once. Otherwise the XML key
    ''' written by DataBind is turned back into a KeyValue.
    ''' </summary>
    Public Overridable  Sub Delete()
        If Me.IsNewRecord Then
            Return
        End If
        
        Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    
        UserRoleTable.DeleteRecord(pk)

        ' After the delete, the parent table is flagged so its next reload leaves out the removed
        ' row.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
    End Sub



    ''' <summary>
    ''' The row reloads and rebinds only when no error is on the page and a refresh or a change flag
    ''' asks for it. After an error it keeps the values the user saw next to the alert.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Load data from the database
                Me.LoadData()
                Me.DataBind()
            End If

            
           
        Catch ex As Exception
          ' Exceptions are shown to the user as a script alert instead of failing the page;
          ' EndTransaction in Finally runs either way.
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
        ''' Restores the values that SaveViewState wrote. Missing or blank entries leave the current
        ''' values, and Boolean.Parse gets only "True" or "False" because SaveViewState stores
        ''' Boolean.ToString().
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim() <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
            
        End Sub

        ''' <summary>
        ''' The entries are written into ViewState before the base call serialises it, so they are
        ''' included in the saved state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function
    
    ''' <summary>
    ''' Empty overridable hook that DataBind calls for the delete button.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()
        
    End Sub
    
    
        
    ''' <summary>
    ''' Builds the client-side popup for editing. The {UserRoleTableControlRow:PK} token is resolved
    ''' first by this row and then by the page. The popup style and the client ID of the table's
    ''' postback tracker are added encrypted, and the script returns false, so a click opens the
    ''' popup without posting back.
    ''' </summary>
    Public Overridable Sub SetEditRowButton()
        Try
            Dim preferredUrl As String
            preferredUrl = "../UserRole/Edit-UserRole.aspx?UserRole={UserRoleTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
          
            ' The row's ModifyRedirectUrl goes through Page.EvaluateExpressions with this row as
            ' context, which needs a record; GetRecord throws when none is available.
            preferredUrl = Me.ModifyRedirectUrl(preferredUrl, "", True)
            preferredUrl = Me.Page.ModifyRedirectUrl(preferredUrl, "", True)
            preferredUrl &= "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(GetParentTableControl(), ("UserRoleTableControl_PostbackTracker")).ClientID, True)
            Dim js As String = ""
            js = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(GetParentTableControl(), ("UserRoleTableControl_PostbackTracker")).ClientID & "'), '" & preferredUrl & "', true, event);" 
            Me.EditRowButton.Attributes("onClick") = js & "return false;"
        Catch
        End Try
    End Sub
    
        
    ''' <summary>
    ''' Runs inside a transaction. On a page refresh, which re-posts the same form, the delete is
    ''' skipped, so reloading the browser does not repeat it.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        Try
            DbUtils.StartTransaction
            
            If Not Me.Page.IsPageRefresh Then
        
                Me.Delete()
            
            End If
      
            Me.Page.CommitTransaction(sender)
          
        Catch ex As Exception
            ' Upon error, rollback the transaction
            Me.Page.RollBackTransaction(sender)
            ' Setting ErrorOnPage stops PreRender from rebinding the row after the rollback.
            Me.Page.ErrorOnPage = True
        
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    
    End Sub
        
    ''' <summary>
    ''' Server-side path for the edit button. It runs only when the click posts back, for example
    ''' when SetEditRowButton did not attach its onClick script.
    ''' </summary>
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        
        Dim url As String
        url = "../UserRole/Edit-UserRole.aspx?UserRole={UserRoleTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
        
        ' An existing RedirectStyle from the current request is carried into the URL before the
        ' tokens are resolved.
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        Dim success As Boolean = True
        Dim targetUrl As String = ""
        Try
            DbUtils.StartTransaction
            url = Me.ModifyRedirectUrl(url,"",True)
            url = Me.Page.ModifyRedirectUrl(url,"",True)

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            success = False
            Me.Page.ErrorOnPage = True
        
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
        ' On success a startup script opens the edit page as a popup once the postback response
        ' loads. Here the URL is JavaScript-string encoded because it is placed inside a quoted
        ' script literal.
        If success Then
            Me.Page.ShouldSaveControlsToSession = True
            
            url &= "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(GetParentTableControl(), ("UserRoleTableControl_PostbackTracker")).ClientID, True)
            Dim popupScript As String = ""
            popupScript = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(GetParentTableControl(), ("UserRoleTableControl_PostbackTracker")).ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "EditRowButton_Click", popupScript, True)
            
        End If
    
    End Sub

    
    
        ''' <summary>
        ''' Navigates to the role's page. The FK:RoleUserRole token is resolved against this row's
        ''' record inside a transaction, and the redirect happens only after EndTransaction has run.
        ''' </summary>
        Public Overridable Sub RoleID_Click(ByVal sender As Object, ByVal args As System.EventArgs)
    
        Dim url As String
        url = "../Role/Show-Role.aspx?Role={UserRoleTableControlRow:FK:RoleUserRole}"
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        Dim success As Boolean = True
        Dim targetUrl As String = ""
        Try
            DbUtils.StartTransaction
            url = Me.ModifyRedirectUrl(url,"",True)
            url = Me.Page.ModifyRedirectUrl(url,"",True)

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            success = False
            Me.Page.ErrorOnPage = True
        
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
        If success Then
            Me.Page.ShouldSaveControlsToSession = True
            ' ShouldSaveControlsToSession is set before Response.Redirect, because the redirect
            ' ends the current response.
            Me.Page.Response.Redirect(url)
            
        End If
    
        End Sub
        
        ''' <summary>
        ''' Navigates to the user's page with the FK:UserUserRole token, using the same transaction,
        ''' error and redirect steps as RoleID_Click.
        ''' </summary>
        Public Overridable Sub UserId0_Click(ByVal sender As Object, ByVal args As System.EventArgs)
    
        Dim url As String
        url = "../User/Show-User.aspx?User={UserRoleTableControlRow:FK:UserUserRole}"
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        Dim success As Boolean = True
        Dim targetUrl As String = ""
        Try
            DbUtils.StartTransaction
            url = Me.ModifyRedirectUrl(url,"",True)
            url = Me.Page.ModifyRedirectUrl(url,"",True)

        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            success = False
            Me.Page.ErrorOnPage = True
        
              Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
        
        If success Then
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
            
        End If
    
        End Sub
        
    

#Region "Helper Properties"
    
    ''' <summary>
    ''' Holds a Hashtable that starts empty for each new control instance; nothing in this class
    ''' fills it.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(value As Hashtable)
            _PreviousUIData = Value
        End Set
    End Property
    Dim _PreviousUIData As New Hashtable
    ''' <summary>
    ''' Kept in ViewState, so the record key set by DataBind is still there on the next postback for
    ''' LoadData, Delete and GetRecord.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CType(Me.ViewState("BaseUserRoleTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BaseUserRoleTableControlRow_Rec") = value
        End Set
    End Property
    
    ''' <summary>
    ''' Typed view of the base record field; the cast assumes only UserRoleRecord values are stored
    ''' there.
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
    ''' Carried across postbacks by SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(value As String)
            Me._Checksum = Value
        End Set
    End Property
    Dim _checkSum As String
        
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property
    Dim _TotalPages As Integer
    
    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = Value
        End Set
    End Property
    Dim _PageIndex As Integer
    
    Public Property DisplayLastPage() As Boolean
        Get
            Return Me._DisplayLastPage
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayLastPage = value
        End Set
    End Property
    Dim _DisplayLastPage As Boolean
  
    ''' <summary>
    ''' Each access searches the child controls again by ID, with no caching; CType throws if a
    ''' control with that ID has a different type.
    ''' </summary>
    Public ReadOnly Property DeleteRowButton() As ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), ImageButton)
        End Get
    End Property
    
  
    Public ReadOnly Property EditRowButton() As ImageButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "EditRowButton"), ImageButton)
        End Get
    End Property
    
  
    Public ReadOnly Property RoleID() As LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "RoleID"), LinkButton)
        End Get
    End Property
    
    Public ReadOnly Property RoleIDLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), Literal)
        End Get
    End Property
    
  
    Public ReadOnly Property UserId0() As LinkButton
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UserId0"), LinkButton)
        End Get
    End Property
    
    Public ReadOnly Property UserIDLabel() As Literal
        Get
            Return CType(MiscUtils.FindControlRecursively(Me, "UserIDLabel"), Literal)
        End Get
    End Property
    

    ''' <summary>
    ''' The three-argument form hands the URL to the page's expression evaluator and passes this row
    ''' as the context.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url AS String, arg AS String, ByVal bEncrypt AS Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(url AS String, arg AS String, ByVal bEncrypt AS Boolean, ByVal includeSession AS Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    ''' <summary>
    ''' Gets the row's record and ignores any exception from GetRecord. A URL containing "{" needs a
    ''' record to fill its tokens, so it fails with a localized error. A URL without "{" is still
    ''' evaluated when no record exists.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt AS Boolean) As String
        

        Dim rec As UserRoleRecord = Nothing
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
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt AS Boolean, ByVal includeSession AS Boolean) As String
        

        Dim rec As UserRoleRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
        
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        ' When includeSession is False, the overload with a trailing False argument is used;
        ' otherwise it matches the three-argument path.
        If includeSession
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

  
  
            
    ''' <summary>
    ''' Returns the in-memory record when one is loaded, else fetches it by RecordUniqueId; with
    ''' neither it throws a localized error, which the EvaluateExpressions callers catch.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRoleRecord
        
        If Me.DataSource IsNot Nothing Then
            Return Me.DataSource
        End If
        if Not Me.RecordUniqueId is Nothing Then
            Return UserRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
       ' Localization.
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

    End Function

  
  
    ''' <summary>
    ''' Shadows Page with the application page type so its helpers can be called; the cast throws if
    ''' the hosting page is not a BaseApplicationPage.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region

End Class

End Namespace
