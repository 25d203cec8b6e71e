' Displays one user record as a row inside a UserTableControl, with read-only literals for email,
' first name, last name, phone and UserName0, plus edit and delete image buttons. LoadData turns
' RecordUniqueId, which is kept in ViewState, into a UserRecord. DataBind writes that record's
' formatted fields into the literals and refreshes IsNewRecord and RecordUniqueId. PreRender
' reloads and rebinds inside a database transaction when the page is refreshed or DataChanged or
' ResetData is set, and Delete and SaveData also flag the parent UserTableControl so it rebinds.
' The edit button opens an edit page in a popup whose URL is built by evaluating expressions
' against this row's record.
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

#End Region

Namespace Controls.Show_User_Table

'
' User single record control
'
Public Class BaseUserTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Delegate bound to whichever EvaluateFormula overload matches the delegate's signature,
        ''' so code that accepts a DataSource.EvaluateFormulaDelegate can evaluate formulas in the
        ''' context of this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region "Private Members"
        ''' <summary>
        ''' Backing store for PreviousUIData; each instance starts with its own empty table, and
        ''' this class reads or replaces it only through that property.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable


#End Region

#Region "Event Handlers"


        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        ''' <summary>
        ''' Runs on every request, including postbacks, because handlers added with AddHandler are
        ''' not kept between requests; without this wiring the buttons' Click events would reach no
        ''' handler.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


            ' Setup the button events.
            
            DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' The onClick attribute set just above asks for confirmation in the browser; when
            ' confirm returns false the postback is cancelled, so DeleteRowButton_Click runs only
            ' after the user accepts.
            AddHandler DeleteRowButton.Click, New ImageClickEventHandler(AddressOf DeleteRowButton_Click)
            AddHandler EditRowButton.Click, New ImageClickEventHandler(AddressOf EditRowButton_Click)
            
        End Sub

        ''' <summary>
        ''' Always replaces DataSource: with a fresh read of the record named by RecordUniqueId, or
        ''' with a new empty UserRecord when no id is stored (an id that is blank or only whitespace
        ''' counts as none). SaveData and PreRender call it, so any in-memory changes on the
        ''' previous DataSource are dropped.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the DataSource if it is not already loaded.
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                DataSource = BaseUserTable.GetRecord(RecordUniqueId, True)

            Else
                DataSource = New UserRecord()
            End If
        End Sub

        ''' <summary>
        ''' Order matters here: base binding and session cleanup run first, then the early return
        ''' below leaves every widget untouched when there is no record.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds all of the columns to their
            ' respective UI widgets and also populates all other
            ' non-column widgets on the control such as foreign field
            ' displays, lookups, etc.

            MyBase.DataBind()

            ' Runs before the null check, so control state held in session is cleared even when no
            ' record gets bound.
            ClearControlsFromSession()

            ' If the DataSource is Nothing, then there no record was found.
            If DataSource Is Nothing Then
                Return
            End If

            ' Call the Set methods for each control

          SetEmail()
          SetEmailLabel()
          SetFirstname()
          SetFirstnameLabel()
          SetLastname()
          SetLastnameLabel()
          SetPhone()
          SetPhoneLabel()
          SetUserName0()
          SetUsernameLabel()
          SetDeleteRowButton()
          SetEditRowButton()

            ' A record counts as new until IsCreated shows otherwise. In that case IsNewRecord
            ' becomes False and RecordUniqueId is refreshed from the record's key in XML form,
            ' which Delete later parses back with KeyValue.XmlToKey. The empty record from
            ' LoadData's else branch stays new, so Delete returns without touching the database.
            IsNewRecord = True

            If DataSource.IsCreated Then
                IsNewRecord = False
                If Me.DataSource.GetID() IsNot Nothing Then
                    RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If
      
        End Sub
        
    Public Overridable Sub SetEmail()
            If Me.DataSource IsNot Nothing AndAlso DataSource.EmailSpecified Then

                ' Try to format the field value.
                Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Email)

                ' Now HTML-encode the formatted value
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' Set the UI widget with the formatted value
                Me.Email.Text = formattedValue
            Else
                ' With no record or an unspecified field, the column formatter is applied to the
                ' column's default value, so a new record shows defaults rather than nothing.
                Me.Email.Text = BaseUserTable.Email.Format(BaseUserTable.Email.DefaultValue)
            End If

            ' A Literal with empty text renders nothing, and the &nbsp; keeps the table cell from
            ' collapsing. It is assigned after encoding, so the browser receives the entity
            ' itself.
            If Me.Email.Text Is Nothing OrElse Me.Email.Text.Trim = "" Then
                    Me.Email.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetEmail, applied to the Firstname column and widget.
        ''' </summary>
        Public Overridable Sub SetFirstname()
            If Me.DataSource IsNot Nothing AndAlso DataSource.FirstnameSpecified Then

                ' Try to format the field value.
                Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Firstname)

                ' Now HTML-encode the formatted value
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' Set the UI widget with the formatted value
                Me.Firstname.Text = formattedValue
            Else
                Me.Firstname.Text = BaseUserTable.Firstname.Format(BaseUserTable.Firstname.DefaultValue)
            End If

            If Me.Firstname.Text Is Nothing OrElse Me.Firstname.Text.Trim = "" Then
                    Me.Firstname.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetEmail, applied to the Lastname column and widget.
        ''' </summary>
        Public Overridable Sub SetLastname()
            If Me.DataSource IsNot Nothing AndAlso DataSource.LastnameSpecified Then

                ' Try to format the field value.
                Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Lastname)

                ' Now HTML-encode the formatted value
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' Set the UI widget with the formatted value
                Me.Lastname.Text = formattedValue
            Else
                Me.Lastname.Text = BaseUserTable.Lastname.Format(BaseUserTable.Lastname.DefaultValue)
            End If

            If Me.Lastname.Text Is Nothing OrElse Me.Lastname.Text.Trim = "" Then
                    Me.Lastname.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetEmail, applied to the Phone column and widget.
        ''' </summary>
        Public Overridable Sub SetPhone()
            If Me.DataSource IsNot Nothing AndAlso DataSource.PhoneSpecified Then

                ' Try to format the field value.
                Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.Phone)

                ' Now HTML-encode the formatted value
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' Set the UI widget with the formatted value
                Me.Phone.Text = formattedValue
            Else
                Me.Phone.Text = BaseUserTable.Phone.Format(BaseUserTable.Phone.DefaultValue)
            End If

            If Me.Phone.Text Is Nothing OrElse Me.Phone.Text.Trim = "" Then
                    Me.Phone.Text = "&nbsp;"
                End If

        End Sub

        ''' <summary>
        ''' Same steps as SetEmail, applied to the UserName0 column and widget.
        ''' </summary>
        Public Overridable Sub SetUserName0()
            If Me.DataSource IsNot Nothing AndAlso DataSource.UserName0Specified Then

                ' Try to format the field value.
                Dim formattedValue As String = Me.DataSource.Format(BaseUserTable.UserName0)

                ' Now HTML-encode the formatted value
                formattedValue = HttpUtility.HtmlEncode(formattedValue)

                ' Set the UI widget with the formatted value
                Me.UserName0.Text = formattedValue
            Else
                Me.UserName0.Text = BaseUserTable.UserName0.Format(BaseUserTable.UserName0.DefaultValue)
            End If

            If Me.UserName0.Text Is Nothing OrElse Me.UserName0.Text.Trim = "" Then
                    Me.UserName0.Text = "&nbsp;"
                End If

        End Sub


        ''' <summary>
        ''' The label setters have empty bodies, so labels keep the text from the markup; DataBind
        ''' still calls them, so an override in a subclass takes effect on every bind.
        ''' </summary>
        Public Overridable Sub SetEmailLabel()
          
        End Sub
        
        Public Overridable Sub SetFirstnameLabel()
          
        End Sub
        
        Public Overridable Sub SetLastnameLabel()
          
        End Sub
        
        Public Overridable Sub SetPhoneLabel()
          
        End Sub
        
        Public Overridable Sub SetUsernameLabel()
          
        End Sub
        
        ''' <summary>
        ''' The shorter overloads only fill in defaults and forward to the six-argument version: no
        ''' explicit record (so the row's DataSource is used), no format, no variables, a new
        ''' evaluator, and includeDS True unless it is passed.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
          Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
          Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
          
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
          Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
          
    ''' <summary>
    ''' A caller-supplied evaluator is reused, but its Variables are cleared first so values from an
    ''' earlier call do not carry over; the given variables are then copied in. Because the source
    ''' is a dictionary and the target was just emptied, the keys cannot collide.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If
      
      e.Variables.Clear()
      If variables IsNot Nothing Then
        For Each entry As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(entry.Key, entry.Value)
        Next
      End If
        
      ' An explicitly passed record takes precedence; otherwise the row's own DataSource is used,
      ' and that may itself be Nothing.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      
      'register
      e.CallingControl = Me
      
      Dim result As Object = e.Evaluate(formula)
      
      ' A result of Nothing becomes an empty string. A format is applied through
      ' BaseFormulaUtilsGEN.Format only when the formula has no "Format(" call of its own, so for
      ' "=Total" with a format the result is formatted, while "=Format(Total, ...)" returns the
      ' result's ToString unchanged. An empty formula with a format also goes through Format.
      If result Is Nothing Then
        Return ""
      ElseIf Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
            Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
        End If
      End If
      Return result.ToString()
        
    End Function

        Public Overridable Sub RegisterPostback()



        End Sub
    
        ''' <summary>
        ''' Reload, validate, copy UI values, then save only if something changed. Because LoadData
        ''' replaces DataSource first, values must reach the record through GetUIData after the
        ''' reload, so what gets saved depends on what overrides of the Get methods write. This
        ''' row's DataChanged and ResetData are set even when nothing was saved, which makes
        ''' PreRender reload and rebind it.
        ''' </summary>
        Public Overridable Sub SaveData()

            LoadData()
            ' This calls the Validate method of the each of the user controls.
            Validate()
            GetUIData()

            If Me.DataSource.IsAnyValueChanged Then
                ' Save the record
                Me.DataSource.Save()

                ' The parent table is found by name through MiscUtils.GetParentControlObject and
                ' flagged so it also reloads and rebinds its rows; the CType assumes this row sits
                ' inside a UserTableControl.
                CType(MiscUtils.GetParentControlObject(Me, "UserTableControl"), Controls.Show_User_Table.UserTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "UserTableControl"), Controls.Show_User_Table.UserTableControl).ResetData = True

            End If
            Me.DataChanged = True
            Me.ResetData = True
      
        End Sub


        ''' <summary>
        ''' Calls the column getters in a fixed order; their bodies are empty here, so overriding
        ''' them is how values from the UI would be copied into DataSource.
        ''' </summary>
        Public Overridable Sub GetUIData()
            GetEmail()
            GetFirstname()
            GetLastname()
            GetPhone()
            GetUserName0()
        End Sub

        Public Overridable Sub GetEmail()

        End Sub

        Public Overridable Sub GetFirstname()

        End Sub

        Public Overridable Sub GetLastname()

        End Sub

        Public Overridable Sub GetPhone()

        End Sub

        Public Overridable Sub GetUserName0()

        End Sub

        
          Public Overridable Function CreateWhereClause() As WhereClause
            
            Return Nothing
          End Function

        Public Overridable Sub Validate()

            
        End Sub

        ''' <summary>
        ''' Does nothing for a new record, which has no stored key. Otherwise the key is rebuilt
        ''' from the XML string that DataBind put in RecordUniqueId, the record is deleted by that
        ''' key, and the parent table is flagged so the row is gone after the next reload. The
        ''' transaction is supplied by the caller, DeleteRowButton_Click.
        ''' </summary>
        Public Overridable Sub Delete()

            If Me.IsNewRecord Then
                    Return
            End If

            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

                    BaseUserTable.DeleteRecord(pk)

      
            ' Same parent lookup and flags as in SaveData.
            CType(MiscUtils.GetParentControlObject(Me, "UserTableControl"), Controls.Show_User_Table.UserTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "UserTableControl"), Controls.Show_User_Table.UserTableControl).ResetData = True

        End Sub

        ''' <summary>
        ''' Runs late in the page cycle, after the click handlers, so flags set by SaveData, Delete
        ''' or the parent table are seen here. When ErrorOnPage is set, as DeleteRowButton_Click
        ''' does on failure, no reload happens. An exception during the reload becomes a script
        ''' alert instead of failing the page, and EndTransaction in Finally closes the transaction
        ''' on every path.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender

            Try
                ' Start a transaction on the database.
                DbUtils.StartTransaction
    
          Me.RegisterPostback()
              
                
                If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data. This is needed because the Data might have changed
                    ' as a result of postback processing.
                    Me.LoadData
                    Me.DataBind
                End If
            Catch ex As Exception
                ' The alert key is fixed, so it is the same key used by the button handlers in
                ' this class.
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
        ''' The base state is loaded first so that ViewState holds the saved entries before they are
        ''' read. Missing or blank entries leave the current values alone. IsNewRecord is stored as
        ''' Boolean.ToString text, so Boolean.Parse reads "True" or "False" back.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        ''' <summary>
        ''' Both values are written before the base call serializes ViewState; CheckSum lives only
        ''' in a plain field, so without this it would not survive a postback.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetDeleteRowButton()
                
      End Sub
      ''' <summary>
      ''' Builds the client-side onClick for the edit button at bind time. The brace token in the
      ''' URL is expanded by this row's ModifyRedirectUrl and then by the page's, with encryption
      ''' requested. RedirectStyle and Target are appended encrypted, Target being the client id of
      ''' the table's postback tracker. The script opens the popup through initializePopupPage2 and
      ''' returns false so the button does not post back; any exception raised while building it is
      ''' caught and the attribute is left unchanged.
      ''' </summary>
      Public Overridable Sub SetEditRowButton()
        Try
        Dim popupScript As String
        Dim url As String = "../User/Edit-User.aspx?User={UserTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
        url = ModifyRedirectUrl(url, "",True)
    url = Page.ModifyRedirectUrl(url, "",True)
      url &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(GetParentTableControl(), "UserTableControl_PostbackTracker").ClientID, True)
      popupScript = ""
      
      popupScript = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(GetParentTableControl(), "UserTableControl_PostbackTracker").ClientID & "'), '" & url & "', true, event);"
      
    Me.EditRowButton.Attributes("onClick") = popupScript & "return false;"  

        Catch ex As Exception
        End Try
      End Sub

      ''' <summary>
      ''' Wraps Delete in a transaction committed through the page. On a browser refresh
      ''' IsPageRefresh skips the delete so a resubmitted post does not delete again, but the
      ''' transaction is still committed. On failure the transaction is rolled back, ErrorOnPage is
      ''' set, which stops PreRender from reloading, and the message is shown as an alert;
      ''' EndTransaction runs in every case.
      ''' </summary>
      Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        Try ' Start a transaction on the database.
            DbUtils.StartTransaction
        If Not Page.IsPageRefresh Then
          Delete()
        End If
        Page.CommitTransaction(sender)
      Catch ex As Exception
        Page.RollBackTransaction(sender)
        Page.ErrorOnPage = True
        
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            DbUtils.EndTransaction
      End Try
      
      End Sub
      
      ''' <summary>
      ''' Server-side route to the same popup as SetEditRowButton. The URL's expressions are
      ''' evaluated inside a transaction, and on failure proceed is cleared so no popup script is
      ''' registered. On success the page is flagged to save controls to session, and a startup
      ''' script opens the popup; here the URL is JavaScript-string-encoded before it is placed in
      ''' quotes.
      ''' </summary>
      Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
          
        Dim url As String = "../User/Edit-User.aspx?User={UserTableControlRow:PK}&TabVisible=False&SaveAndNewVisible=False"
        
      ' A RedirectStyle value from the current request is appended as it is, ahead of the
      ' encrypted Popup style added further down.
      If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      Dim proceed As Boolean = True
      
      Dim popupScript As String = ""
      Try ' Start a transaction on the database.
            DbUtils.StartTransaction()

          
        url = ModifyRedirectUrl(url, "",True)
    url = Page.ModifyRedirectUrl(url, "",True)

      Catch ex As Exception
        Page.RollBackTransaction(sender)
        proceed = False
        Page.ErrorOnPage = True
        
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
            DbUtils.EndTransaction()
      End Try
  
      If proceed Then
          Page.ShouldSaveControlsToSession=True
            url &= "&RedirectStyle=" & Page.Encrypt("Popup", True) & "&Target=" & Page.Encrypt(MiscUtils.FindControlRecursively(GetParentTableControl(), "UserTableControl_PostbackTracker").ClientID, True)
      popupScript = ""
      
      popupScript = "initializePopupPage2(document.getElementById('" & MiscUtils.FindControlRecursively(GetParentTableControl(), "UserTableControl_PostbackTracker").ClientID & "'), '" & HttpUtility.JavaScriptStringEncode(url) & "', true, event);"
      
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "EditRowButton_Click", popupScript, True)
      End If
      End Sub

      
#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Returns and replaces the shared table by reference; assigning a new table swaps the
        ''' instance rather than copying its entries.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        
        ''' <summary>
        ''' Kept in ViewState under a key specific to this class, so it survives postbacks and
        ''' LoadData can reload the same record; it holds the key in the XML form produced by
        ''' GetID.ToXmlString.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseUserTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseUserTableControlRow_Rec") = value
            End Set
        End Property
        
    Private _checkSum As String
    Public Overridable Property CheckSum() As String
      Get
        Return _checkSum
      End Get
      Set(ByVal value As String)
        _checkSum = value
      End Set
    End Property
    
    ''' <summary>
    ''' The paging values live in plain fields and, unlike RecordUniqueId, are not written to
    ''' ViewState, so they start at 0 or False on every request.
    ''' </summary>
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

#End Region

#Region "Helper Functions"
        
    ''' <summary>
    ''' Each widget property searches recursively by ID on every access instead of caching the
    ''' result. If the search yields Nothing, the property returns Nothing; a control of another
    ''' type makes CType throw InvalidCastException.
    ''' </summary>
    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
      
    Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
      
    Public ReadOnly Property Email() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "Email"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property EmailLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "EmailLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property Firstname() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "Firstname"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property FirstnameLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "FirstnameLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property Lastname() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "Lastname"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property LastnameLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "LastnameLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property Phone() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "Phone"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property PhoneLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "PhoneLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property UserName0() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "UserName0"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        
    Public ReadOnly Property UsernameLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(MiscUtils.FindControlRecursively(Me, "UsernameLabel"), System.Web.UI.WebControls.Literal)
        End Get
      End Property
        

        ''' <summary>
        ''' Both overloads pass the URL to the page's EvaluateExpressions with Me as the context, so
        ''' expressions are resolved against this row.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String 
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
      Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function
    
    ''' <summary>
    ''' Any exception from GetRecord is ignored here. A URL containing "{" needs a record to fill
    ''' its expressions, so without one a localized error is thrown; a URL with no braces passes
    ''' through with rec set to Nothing.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    
        Dim rec As UserRecord = Nothing
        Try
          rec = Me.GetRecord()
        Catch
        End Try
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    ''' <summary>
    ''' Same record check as the overload above; includeSession True goes to the four-argument
    ''' overload, and False goes to the five-argument one with False.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    
        Dim rec As UserRecord = Nothing
        Try
          rec = Me.GetRecord()
        Catch
        End Try
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        If includeSession Then
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function
    
    
        
        ''' <summary>
        ''' Uses the bound DataSource first, then a fresh read by RecordUniqueId. Unlike LoadData,
        ''' only Nothing counts as missing here, so a blank id is still passed to GetRecord. With
        ''' neither available, a localized error is thrown, which the EvaluateExpressions overrides
        ''' catch.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRecord
          
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            
            If RecordUniqueId IsNot Nothing Then
              Return BaseUserTable.GetRecord(RecordUniqueId, True)
            End If
            
      ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function


        ''' <summary>
        ''' Retypes the base Page as BaseApplicationPage; DirectCast throws InvalidCastException if
        ''' the row is hosted on a page of any other type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "Data Properties"
       ''' <summary>
       ''' Shadows the base DataSource with a UserRecord view of the same _DataSource field;
       ''' DirectCast throws if that field holds a record of another type.
       ''' </summary>
       Public Shadows Property DataSource() As UserRecord
        Get
          Return DirectCast(Me._DataSource, UserRecord)
    End Get
        Set(value As UserRecord)
          Me._DataSource = value
          

        End Set
        End Property
        
#End Region


    End Class

End Namespace
