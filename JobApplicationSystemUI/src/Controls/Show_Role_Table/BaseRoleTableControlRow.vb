' Drives one row of a role table, showing a role's name with image buttons that delete the role or
' open its edit page in a popup. Load wires the buttons. PreRender reloads the record through
' LoadData and DataBind whenever the page was refreshed, data changed or a reset was requested.
' DataBind fills the name literal and the edit button's client script. The row remembers its
' record through RecordUniqueId and IsNewRecord, which round-trip in view state between requests.
' Delete and SaveData set DataChanged and ResetData on the enclosing RoleTableControl so the whole
' table rebinds, and every EvaluateFormula overload funnels into the six-argument version.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.Serialization

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Role_Table

#Region "Section 1: Do not modify this section."

''' <summary>
''' Row control bound to a single RoleRecord; its record identity survives postbacks only through
''' view state, not through the DataSource field.
''' </summary>
Public Class BaseRoleTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' AddressOf binds whichever EvaluateFormula overload matches the delegate type's
        ''' signature, so the data layer can evaluate formulas with this row as the calling control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' Backing store for PreviousUIData; it starts as an empty Hashtable, so the getter returns
        ''' Nothing only if a caller assigns Nothing.
        ''' </summary>
        Private _PreviousUIData As New System.Collections.Hashtable()

#End Region

    
#Region "Section 2: Do not modify this section."

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub
        
        ''' <summary>
        ''' The client onClick returns the confirm result, so cancelling the dialog stops the
        ''' postback and DeleteRowButton_Click never runs; handlers added with AddHandler are not
        ''' persisted, so they are attached again on every Load.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

            ' Setup event handlers.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
        End Sub

#End Region

    
#Region "Section 3: You may modify this section to add your own methods to the control."


        ''' <summary>
        ''' A blank or missing RecordUniqueId yields a new unsaved RoleRecord, which DataBind then
        ''' sees as not created and treats as a new record.
        ''' </summary>
        Public Overridable Sub LoadData()
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                DataSource = BaseRoleTable.GetRecord(RecordUniqueId, True)
            Else
                DataSource = New RoleRecord()
            End If
        End Sub
        ''' <summary>
        ''' Binds the base first and clears session-held control values, then fills each child
        ''' control before working out whether the record is new.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' Clear all the session variables for the controls placed on the row on this table on the control web form.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Returning here leaves IsNewRecord and RecordUniqueId holding whatever values
                ' they had before.
                Return
            End If


            Me.SetRoleName()
        
            Me.SetRoleNameLabel()


            Me.SetDeleteRowButton()

            Me.SetEditRowButton()

            ' Defaults to new; only a record that already exists in storage flips it and refreshes
            ' RecordUniqueId from its primary key, the XML string that LoadData and Delete later
            ' parse.
            IsNewRecord = True
        
            If Me.DataSource.IsCreated Then
                IsNewRecord = False
            
                If DataSource.GetID IsNot Nothing Then
                    RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If

            Dim isMasterRecordEmpty As Boolean = False

        End Sub
        Public Overridable Sub SetRoleName()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.RoleNameSpecified Then
            
                ' The Literal renders its text unescaped, so the formatted value is HTML-encoded;
                ' for example "R&D" becomes "R&amp;D".
                Dim formattedValue As String = Me.DataSource.Format(BaseRoleTable.RoleName)
            
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.RoleName.Text = formattedValue
            Else
                Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
            End If
       
            ' A blank name is replaced with a non-breaking space so the cell still renders
            ' content.
            If Me.RoleName.Text Is Nothing OrElse Me.RoleName.Text.Trim = "" Then
                Me.RoleName.Text = "&nbsp;"
            End If
        
        End Sub
        
        Public Overridable Sub SetRoleNameLabel()
        
        End Sub
        
        ''' <summary>
        ''' Uses the caller's evaluator or a new one, loads the variables, points it at the given
        ''' record or else this row's DataSource, and evaluates; a Nothing result becomes "".
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator ) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Clearing first stops variables from an earlier call on a reused evaluator from
            ' carrying over into this one.
            e.Variables.Clear()

            ' Add Variables
            Dim variableEnum As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object))
            If variables IsNot Nothing Then
                variableEnum = variables.GetEnumerator()
                Do While variableEnum.MoveNext
                    e.Variables.Add(variableEnum.Current.Key, variableEnum.Current.Value)
                Loop
            End If

            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me

            Dim results As Object
            results = e.Evaluate(formula)
            If (results Is Nothing) Then
                Return ""
            End If

            ' Format is applied only when the formula does not already call Format( itself: with
            ' format "n2", formula "Price" is formatted, but "Format(Price, 'c')" returns
            ' results.ToString(); an empty formula with a format still gets formatted.
            If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtils.Format(results, format)
            Else
                Return results.ToString()
            End If
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
    
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
    
        ''' <summary>
        ''' This overload passes Nothing for the format, so its result always comes from
        ''' results.ToString().
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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
        ''' Called at the start of PreRender; it registers nothing here and is left for overrides.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
        End Sub
        
        ''' <summary>
        ''' Reloads the stored record first, so UI values apply to fresh data, then validates and
        ''' copies UI values; the save and the parent table's flags happen only when a value
        ''' changed, while this row's own flags are always set, so PreRender rebinds it either way.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()
            Me.Validate()
            Me.GetUIData()
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(MiscUtils.GetParentControlObject(Me, "RoleTableControl"), RoleTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "RoleTableControl"), RoleTableControl).ResetData = True
            End If
            Me.DataChanged = True
            Me.ResetData = True
        End Sub
        
        ''' <summary>
        ''' GetRoleName copies nothing here, since the name is a read-only literal, so
        ''' IsAnyValueChanged reflects only what overrides put into the record.
        ''' </summary>
        Public Overridable Sub GetUIData()
          
            Me.GetRoleName()
        
        End Sub

    
        Public Overridable Sub GetRoleName()
        
        End Sub
        
        ''' <summary>
        ''' The row applies no filter of its own; Nothing is returned in every case.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
                
            Dim hasFilters As Boolean = False
            Return Nothing
        End Function

        Public Overridable Sub Validate()
        
        End Sub

        ''' <summary>
        ''' A record that was never stored has no key to delete, so the call does nothing; otherwise
        ''' the key is parsed from the XML that DataBind saved, and the parent table is flagged to
        ''' reload so the deleted row disappears.
        ''' </summary>
        Public Overridable Sub Delete()
            
            If Me.IsNewRecord Then
                Return
            End If

            Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)
            BaseRoleTable.DeleteRecord(pkValue)

            CType(MiscUtils.GetParentControlObject(Me, "RoleTableControl"), RoleTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "RoleTableControl"), RoleTableControl).ResetData = True

           
        End Sub

        ''' <summary>
        ''' Reloading runs inside a transaction that is always ended in Finally. It is skipped when
        ''' an action already flagged an error, so a failed action doesn't trigger a fresh reload of
        ''' this row. Any exception surfaces as a client alert instead of propagating.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()

                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Load and bind the data again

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

            ' IsNewRecord is stored as "True" or "False", and Boolean.Parse turns it back; a blank
            ' entry leaves the current value unchanged.
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"),  String )
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"),  String )
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
          
            ' These entries are written before MyBase.SaveViewState so they are included in the
            ' state it returns.
            ViewState("IsNewRecord") = IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function
        Public Overridable Sub SetDeleteRowButton()
            
        End Sub
        
        Public Overridable Sub SetEditRowButton()
            
            Try
                ' The {RoleTableControlRow:PK} token is replaced by the row's key, first by this
                ' row's expression evaluation and then at page level; the appended RedirectStyle
                ' and Target values are encrypted, with Target holding the client id of the
                ' table's postback tracker.
                Dim editPageURL As String = "../Role/Edit-Role.aspx?Role={RoleTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
                editPageURL = ModifyRedirectUrl(editPageURL, "",True)
                editPageURL = Me.Page.ModifyRedirectUrl(editPageURL, "",True)
                editPageURL = editPageURL & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me.GetParentTableControl(), "RoleTableControl_PostbackTracker").ClientID, True)
                Dim script As String = ""
                script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me.GetParentTableControl(), "RoleTableControl_PostbackTracker").ClientID & "'), '" & editPageURL & "', true, event);"
                ' Returning false stops the postback, so the popup opens purely on the client; any
                ' exception while building the URL leaves the button's onClick as it was.
                EditRowButton.Attributes("onClick") = script & "return false;"
            Catch ex As System.Exception
            End Try
        
        End Sub
        
        ''' <summary>
        ''' On a page refresh the delete is skipped so a re-posted request cannot delete again. On
        ''' failure the transaction is rolled back and ErrorOnPage is set, which makes PreRender
        ''' skip its rebind.
        ''' </summary>
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs )

            Try 
                DbUtils.StartTransaction
                If Not Me.Page.IsPageRefresh Then
                    Me.Delete()
                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        
        ''' <summary>
        ''' Server-side edit path: resolves the URL tokens inside a transaction, because resolving
        ''' the key may read the record, and on success registers a startup script that opens the
        ''' edit popup.
        ''' </summary>
        Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs )

            Dim isPostBack As boolean = True
            Dim redirectUrl As String = "../Role/Edit-Role.aspx?Role={RoleTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
                     
            ' An incoming RedirectStyle is URL-encoded before it is appended, because it comes
            ' straight from the request.
            If Me.Page.Request("RedirectStyle") <> "" Then
                redirectUrl = redirectUrl & "&RedirectStyle=" & System.Web.HttpUtility.UrlEncode(Me.Page.Request("RedirectStyle"))
            End If    
            
            ' Redirect to the specified page.
        
            
            Dim nonPopupUrl As String = ""
            Try
                DbUtils.StartTransaction
             
                redirectUrl = ModifyRedirectUrl(redirectUrl, "",True)
                redirectUrl = Me.Page.ModifyRedirectUrl(redirectUrl, "",True)
             
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Clearing this flag prevents the popup script from being registered after a
                ' failed URL evaluation.
                isPostBack = False

                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If isPostBack Then
            
                Me.Page.ShouldSaveControlsToSession = True
                             
                redirectUrl = redirectUrl & "&RedirectStyle=" & Me.Page.Encrypt("Popup", True) & "&Target=" & Me.Page.Encrypt(MiscUtils.FindControlRecursively(Me.GetParentTableControl(), "RoleTableControl_PostbackTracker").ClientID, True)
                Dim script As String = ""
                ' The URL is escaped with JavaScriptStringEncode because it is placed inside a
                ' single-quoted JavaScript string.
                script = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(Me.GetParentTableControl(), "RoleTableControl_PostbackTracker").ClientID & "'), '" & System.Web.HttpUtility.JavaScriptStringEncode(redirectUrl) & "', true, event);"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "EditRowButton_Click", script, True)
            
            End If
            
        End Sub
        
    
        
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        
        ' Store and retrieve the RecordUniqueId from the view state
        Public Property RecordUniqueId() As String
            Get
                ' Nothing until DataBind stores a saved record's key or a caller assigns one; it
                ' lives in view state, so it survives postbacks while DataSource does not.
                Return CType(Me.ViewState("BaseRoleTableControlRow_Rec"), String) 
            End Get
            Set
                Me.ViewState("BaseRoleTableControlRow_Rec") = value
            End Set
        End Property

    

        ' Store and retrieve the DataSource from the view state        
        Public Shadows Property DataSource() As RoleRecord
            Get
                ' Typed view of the base class's _DataSource; the CType throws if that field holds
                ' a record that is not a RoleRecord.
                Return CType(Me._DataSource, RoleRecord)
            End Get
            Set(ByVal value As RoleRecord)
                Me._DataSource = value
            End Set
        End Property
    

        Private _checkSum As String
        ''' <summary>
        ''' Kept only in the field during a request and carried across postbacks by SaveViewState
        ''' and LoadViewState.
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
                Return Me._TotalPages
            End Get
            
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
            
        Private _PageIndex As Integer
        Public Property PageIndex() As Integer 
            Get
                Return Me._PageIndex
            End Get
            
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
                 
        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        
        Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                ' Each access searches the row's control tree again, returning Nothing when no
                ' control has that id and throwing if the control found is not an ImageButton.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property RoleName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
        Public ReadOnly Property RoleNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "RoleNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
        
          
        ''' <summary>
        ''' Passing Me lets the page resolve URL tokens such as {RoleTableControlRow:PK} against
        ''' this row's record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function
        ''' <summary>
        ''' Failure to get the record is ignored unless the URL contains a "{" token that needs it;
        ''' for example "../Role/List.aspx" resolves with rec Nothing, but a URL with a {…:PK} token
        ''' throws a localized error.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As RoleRecord = Nothing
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
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            Dim rec As RoleRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, the five-argument overload is called with False.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        ''' <summary>
        ''' Prefers the bound DataSource and otherwise fetches by RecordUniqueId without storing the
        ''' result, so each call in that case reads the record again; with neither available it
        ''' throws a localized error.
        ''' </summary>
        Public Overridable Function GetRecord() As RoleRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            If RecordUniqueId IsNot Nothing Then
                Return BaseRoleTable.GetRecord(RecordUniqueId, True)
            End If
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
        
        ' Shadow the Page property with a strongly-typed version for convenience.
        Public Shadows ReadOnly Property Page() As JobApplicationSystem.UI.BaseApplicationPage
            Get 
                ' Casts the base Page, so this throws if the control is hosted on a page that does
                ' not derive from BaseApplicationPage.
                Return CType(MyBase.Page, JobApplicationSystem.UI.BaseApplicationPage)
            End Get
        End Property
        
#End Region

End Class

End Namespace
