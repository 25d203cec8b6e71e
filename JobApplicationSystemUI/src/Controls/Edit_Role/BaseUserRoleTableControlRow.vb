#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Edit_Role

#Region "Section 1: Do not modify this section."

Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

  Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

  Private _PreviousUIData As New System.Collections.Hashtable
  Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
  End Sub

  Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The click handler returns the result of confirm(), so choosing Cancel stops the postback and
    ' the delete handler never runs. The resource text sits inside a double-quoted script string.
    DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
    AddHandler DeleteRowButton.Click, AddressOf DeleteRowButton_Click
    AddHandler EditRowButton.Click, AddressOf EditRowButton_Click
    AddHandler UserId0.SelectedIndexChanged, AddressOf UserId0_SelectedIndexChanged
  End Sub

  ''' <summary>
  ''' A non-blank RecordUniqueId loads the stored record. A missing or whitespace-only id gives a
  ''' fresh, unsaved UserRoleRecord.
  ''' </summary>
  Public Overridable Sub LoadData()
    ' Load the data from the database into a Record object 
    ' and set it to the DataSource property.


    ' Read data from database. Returns an empty record if no record is found.
    If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
       Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
       Return
    End If

    Me.DataSource = New UserRoleRecord()


  End Sub

  Public Overrides Sub DataBind()
    ' The DataBind method binds the user interface controls to values from the Record.
    ' It also loads any foreign key controls' data.
    ' For example, if this table has a foreign key to the Employee table,
    ' then this method will load the EmployeeID into a List control.

    MyBase.DataBind()

    ClearControlsFromSession()

    ' Make sure that the DataSource is initialized.
    If DataSource Is Nothing Then Return

    ' For each field, check to see if a value is specified.  If a value is specified,
    ' then format the value for display.  If no value is specified, then set a default
    ' value (on the linked user control, set the default via the field's "Default Value" property
    ' in the Web Widget Extensions.)

    Me.SetUserId0()
    Me.SetUserIDLabel()

    Me.SetDeleteRowButton()
    Me.SetEditRowButton()

    ' This page is an Edit page.
    IsNewRecord = True

    ' Setting IsNewRecord to False if AutoLoad Record is set
    If Me.DataSource.IsCreated Then
      IsNewRecord = False

      ' Load the Record Unique Id -- which is used to load the record at a later time 
      If (Not Me.DataSource.GetID Is Nothing) Then
        Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
      End If
    End If

    ' Retrieve Saved Search Panels Expand State
    Dim displaySearch As Boolean = False

  End Sub

  Public Overridable Sub SetUserId0()
    ' This sets UserId0

    Dim e As FormulaEvaluator
    Dim previousUIValue As Object = Nothing
    If PreviousUIData.ContainsKey(Me.UserId0.ID) Then
      If PreviousUIData(Me.UserId0.ID) Is Nothing Then
        previousUIValue = Nothing
      Else
        previousUIValue = PreviousUIData(Me.UserId0.ID).ToString()
      End If
    End If

    ' Set the value of QuickSelector UserId0
    Dim defaultValue As String
    ' Where the default comes from, in order: the value kept from the previous request, then the
    ' record's own UserId0 if it is set. For an existing record without a value, nothing, so the
    ' column default never overrides stored data. Only an uncreated record gets the table column's default.
    If PreviousUIData.ContainsKey(Me.UserId0.ID) Then
      defaultValue = CType(previousUIValue, String)
    ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.UserId0Specified Then
      defaultValue = Me.DataSource.UserId0.ToString()
    ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
      defaultValue = Nothing
    Else
      defaultValue = CType(UserRoleTable.UserId0.DefaultValue, System.String)
    End If

    ' A blank default resets the selector to the "Please Select" item with the sentinel value.
    If defaultValue Is Nothing OrElse defaultValue = "" Then
      MiscUtils.ResetSelectedItem(UserId0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
    End If


    Me.UserId0.SetFieldMaxLength(50)

    Dim data As New Dictionary(Of String, Object)
    e = New FormulaEvaluator(Nothing)


    ' Match the default first as a list value and then as display text. Only if both fail is the
    ' user looked up, so a saved value missing from the list still ends up selected.
    If Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "" Then
      If Not MiscUtils.SetSelectedValue(Me.UserId0, defaultValue) Then
        If Not MiscUtils.SetSelectedDisplayText(Me.UserId0, defaultValue) Then


          ' Add in the current value if it is not in the list, otherwise it will be unset when saved.
          Dim userIdSearchWhereClauseForUserId As CompoundFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
          Dim userIdWhereClauseForUserId As WhereClause = New WhereClause()

          userIdSearchWhereClauseForUserId.AddFilter(New BaseClasses.Data.ColumnValueFilter(UserTable.UserId0, defaultValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
          userIdWhereClauseForUserId.AddFilter(userIdSearchWhereClauseForUserId, CompoundFilter.CompoundingOperators.And_Operator)
          Try
            ' Page 0 with page size 1 fetches at most one matching user. The item is added only
            ' when exactly one comes back.
            Dim joinedData() As UserRecord = UserTable.GetRecords(userIdWhereClauseForUserId, New OrderBy(False, False), 0, 1)
            Dim foreignKeySearchDataDictionaries As New Dictionary(Of String, Object)
            If joinedData IsNot Nothing AndAlso joinedData.Length = 1 Then
              Dim foreignKeyData As BaseRecord = joinedData(0)
              Dim userIDDefault As String
              userIDDefault = Nothing
              Dim fkColValue As String
              fkColValue = Nothing

              ' set the value-field
              If joinedData(0).UserId0Specified Then

                userIDDefault = joinedData(0).UserId0.ToString()

                ' set the text-fields
                Dim fkIsComposite As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.UserId0)
                If fkIsComposite AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then
                  fkColValue = UserRoleTable.GetDFKA(foreignKeyData, UserRoleTable.UserId0)
                End If
                If Not fkIsComposite Or String.IsNullOrEmpty(fkColValue) Then
                  fkColValue = foreignKeyData.Format(UserTable.UserId0)
                End If



                If fkColValue Is Nothing OrElse fkColValue.Trim = "" Then
                  fkColValue = userIDDefault
                End If

                MiscUtils.ResetSelectedItem(UserId0, New ListItem(fkColValue, userIDDefault))
              End If
            End If
          Catch
          End Try
        End If
      End If
    End If

    ' The selector URL goes through the row's ModifyRedirectUrl and then the page's. Each query
    ' value is encrypted separately. EmptyValue must stay equal to the "--PLEASE_SELECT--"
    ' sentinel used by the reset above, so a blank choice from the popup matches the list's
    ' placeholder.
    Dim url As String = ModifyRedirectUrl("../User/User-QuickSelector.aspx", "", True)
    url = Page.ModifyRedirectUrl(url, "", True)
    url = url & "?Target=" & Me.UserId0.ClientID & _
        "&Formula=" & Page.Encrypt("= Lastname + "", "" + Firstname", True) & _
        "&IndexField=" & Page.Encrypt("UserID", True) & _
        "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & _
        "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & _
        "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & _
        "&RedirectStyle=" & Page.Encrypt("Popup", True)

    ' Launch pop up windows with a specified Id to set the value
    Me.UserId0.Attributes("onClick") = _
        "initializePopupPage(this, '" & url & "', " & _
        Convert.ToString(UserId0.AutoPostBack).ToLower() & _
        ", event); return false;"

      
  End Sub
  Public Overridable Sub SetUserIDLabel()
    ' Format the Label web control
    ' do nothing
  End Sub


  ''' <summary>
  ''' Variables are cleared first, so a passed-in evaluator never carries values from an earlier
  ''' call. A Nothing data source falls back to this row's record, and a Nothing result yields "".
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If e Is Nothing Then
      e = New FormulaEvaluator(Nothing)
    End If

    e.Variables.Clear()

    Dim resultObj As Object

    ' add variables for formula evaluation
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

    ' Define the calling control.
    e.CallingControl = Me

    resultObj = e.Evaluate(formula)
    If resultObj Is Nothing Then
      Return ""
    End If

    If Not String.IsNullOrEmpty(format) Then
      ' The format is applied here only when the formula contains no "Format(" call, so a value is
      ' not formatted twice.
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        Return BaseFormulaUtilsGEN.Format(resultObj, format)
      End If
    End If

    Return resultObj.ToString()
  End Function

  ''' <summary>
  ''' The shorter overloads fill the missing arguments with Nothing and pass includeDS as True
  ''' unless given.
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
    ' All the postback javascript handlers should be registered in this method.
  End Sub

  ''' <summary>
  ''' The steps run in this order: reload the row, make sure the parent role record is loaded, copy
  ''' its RoleID, validate, then read the UI. Without a parent record the method throws before
  ''' anything is written.
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Update the Editable Columns of Record object using the data entered on the user interface
    ' and call the Save method of the Record object.
    ' This method calls these methods that can be overriden in the inherited class:
    '   GetUIData : Retrieves the data from the user interface into the DataSource.
    '   Validate : This should contain any client-side validation.

    '  When adding any custom validation rules in the inherited class, 
    '  override 'Validate' method and append to the parent class method using 'MyBase.Validate()'.


    ' Reload the Data if not already loaded
    LoadData()

        ' The parent is found by control ID anywhere on the page, not by walking up from this row.
        Dim parentControl As RoleRecordControl = CType(Page.FindControlRecursively("RoleRecordControl"), RoleRecordControl)
    If IsNothing(parentControl) = False AndAlso IsNothing(parentControl.DataSource) Then
      parentControl.LoadData()
    End If

    If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
      Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
    End If

    Me.DataSource.RoleID = parentControl.DataSource.RoleID

    ' Validate the data before saving
    Me.Validate()

    ' Get the data from the Web UI and populate and save the Record
    Me.GetUIData()

    ' Save runs only when some value changed. The row's own DataChanged and ResetData are still
    ' set either way, which makes PreRender reload and rebind it.
    If Me.DataSource.IsAnyValueChanged Then
      Me.DataSource.Save()

        CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True

      CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
    End If

    DataChanged = True
    ResetData = True
  End Sub

  Public Overridable Sub GetUIData()
    ' The GetUIData method gets the data from the Web UI and populates the 
    ' corresponding values into the Record object.


    ' Populate the editable data from the UI

    Me.GetUserId0()

  End Sub

  Public Overridable Sub GetUserId0()
    Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), UserRoleTable.UserId0)
  End Sub

  Public Overridable Function CreateWhereClause() As WhereClause
    ' This is CreateWhereClause for the BaseUserRoleTableControl
    '
    ' CreateWhereClause creates a WHERE clause based on the
    ' query parameters.
    ' This WhereClause is used to query records for Search and Export.

    Dim wc As WhereClause
    Dim hasFiltersUserRoleTableControl As Boolean = False
    Dim hasFiltersRoleRecordControl As Boolean = False

    Return wc
  End Function

  Public Overridable Sub Validate()
    ' Override this method to perform custom Record-level validation.
    ' Make sure to call this base Validate() inside your overriden method in inherited class
  End Sub

  ''' <summary>
  ''' A new record has no stored key, so nothing is deleted. Otherwise the key is rebuilt from the
  ''' XML string that DataBind stored in RecordUniqueId.
  ''' </summary>
  Public Overridable Sub Delete()
    If Me.IsNewRecord Then
      Return
    End If

    Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
    UserRoleTable.DeleteRecord(pk)

            CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
        CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True

  End Sub

  ''' <summary>
  ''' The row reloads and rebinds only when the page has no error and there is a refresh, a data
  ''' change or a reset request. Any exception becomes a script alert, and EndTransaction always
  ''' runs.
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    ' The PreRender event is raised immediately before the page is displayed.
    ' Any database activity, or code that is not specific to rendering, should not be added
    ' here.

    Try
      DbUtils.StartTransaction()
      Me.RegisterPostback()

      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Re-load the data
        Me.LoadData()
        Me.DataBind()
      
      End If
    
    Catch ex As Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction()
    End Try
  End Sub


  Protected Overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' Save UI controls values to the session.
  End Sub

  Protected Overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    ' Clear UI controls values from the session.
  End Sub

  ''' <summary>
  ''' IsNewRecord and CheckSum travel through ViewState as strings. A blank or missing entry leaves
  ''' the current value unchanged. Boolean.Parse reads back the "True"/"False" text written by
  ''' SaveViewState.
  ''' </summary>
  Protected Overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
    If Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim <> "" Then
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
    Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
    If (Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "") Then
      Me.CheckSum = myCheckSum
    End If

  End Sub

  Protected Overrides Function SaveViewState() As Object
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum
    Return MyBase.SaveViewState()
  End Function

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


  Public Overridable Sub SetDeleteRowButton()
  End Sub

  Public Overridable Sub SetEditRowButton()
  End Sub

  Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' DELETE RECORDS 

    ' The DeleteRowButton_Click event handler deletes a record from the database.
    ' It then rebinds the data to the templates.

    Try

      ' Enclose all database retrieval/update code within a Transaction boundary
      DbUtils.StartTransaction()

      ' A page refresh does not repeat the delete. Deletion is deferred: a saved row is queued on
      ' the parent table's deleted-record list and hidden, while a new row is only hidden.
      ' SetFormulaControls then recalculates the table's formulas without it.
      If Not Me.Page.IsPageRefresh Then
        Dim parentControl As UserRoleTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl)
        If Not IsNothing(parentControl) Then
          If Not Me.IsNewRecord Then
            
            parentControl.AddToDeletedRecordIds(CType(Me, UserRoleTableControlRow))
            
          End If
          Me.Visible = False
          parentControl.SetFormulaControls()
      
          
        End If


        
      End If


    Catch ex As Exception
      ' ErrorOnPage makes PreRender skip the reload, so the failed state stays on screen along
      ' with the alert.
      Me.Page.RollBackTransaction(sender)
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

    Finally
      DbUtils.EndTransaction()
    End Try
  End Sub
  Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
    ' NAVIGATE TO SELECTED PAGE

    ' Type: CommandAction
    ' Navigate: Edit-UserRole.aspx
    ' Rows: 1
    ' 
    Dim baseUrl As String = "../UserRole/Edit-UserRole.aspx?UserRole={PK}"
    If Me.Page.Request("RedirectStyle") <> "" Then
      baseUrl &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If

      Dim shouldRedirect As Boolean = True  
            Dim criticalErrorMessage As String = ""     
      Try
        ' Enclose all database retrieval/update code within a Transaction boundary
        DbUtils.StartTransaction()

  
        baseUrl = ModifyRedirectUrl(baseUrl, "", True)
        baseUrl = Me.Page.ModifyRedirectUrl(baseUrl, "", True)
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True
  
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try  
      ' Response.Redirect(url) ends the response by throwing ThreadAbortException. Calling it
      ' outside the Try keeps that exception from reaching the rollback handler. The flag set
      ' first asks the page to save control values to the session before leaving.
      If shouldRedirect Then
        
        Me.Page.ShouldSaveControlsToSession = True
        Me.Page.Response.Redirect(baseUrl)
      End If
    
  End Sub

  Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
  End Sub


  Public Overridable Property PreviousUIData() As System.Collections.Hashtable
    Get
      Return Me._PreviousUIData
    End Get
    Set(ByVal value As System.Collections.Hashtable)
      Me._PreviousUIData = value
    End Set
  End Property

  ''' <summary>
  ''' The id is kept in ViewState, so it survives postbacks while DataSource does not.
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
  ''' A typed view of the base _DataSource field. The setter accepts only a UserRoleRecord.
  ''' </summary>
  Public Shadows Property DataSource() As UserRoleRecord
    Get
      Return CType(Me._DataSource, UserRoleRecord)
    End Get
    Set(ByVal value As UserRoleRecord)
      Me._DataSource = value
    End Set
  End Property

  #Region "Helper Properties"
  
  ''' <summary>
  ''' Each access searches the control tree again, and the result is Nothing when no control has
  ''' that ID.
  ''' </summary>
  Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
    Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

  Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
    Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
    End Get
  End Property

  Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
    Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
    End Get
  End Property

  Public ReadOnly Property UserId0() As BaseClasses.Web.UI.WebControls.QuickSelector
    Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), BaseClasses.Web.UI.WebControls.QuickSelector)
    End Get
  End Property

  Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
    Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property

  #End Region

  #Region "Helper Functions"
  
    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
            Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg as String, bEncrypt As Boolean) As String
      ' check if this control or any of its parent has the DataSource 
      Dim rec As UserRoleRecord = Nothing

      Try
        rec = Me.GetRecord()
      Catch ex As Exception
      End Try

      ' A record is needed only when the URL has a "{" placeholder. Errors from GetRecord are
      ' swallowed, so a failed lookup ends in the localized error here.
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If

      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      ' check if this control or any of its parent has the DataSource 
      Dim rec As UserRoleRecord = Nothing

      Try
        rec = Me.GetRecord()
      Catch ex As Exception
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If

      ' With includeSession False, the five-argument EvaluateExpressions is called with False as
      ' its last argument.
      If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function
    
    
  ''' <summary>
  ''' The in-memory DataSource is preferred. Only when it is Nothing is the record loaded again from
  ''' the stored id, and with no id the result is Nothing.
  ''' </summary>
  Public Overridable Function GetRecord() As UserRoleRecord
    If Not Me.DataSource Is Nothing Then
      Return Me.DataSource
    End If
    
    If Not Me.RecordUniqueId Is Nothing Then
         Return UserRoleTable.GetRecord(Me.RecordUniqueId, True)
    End If
    Return Nothing
  End Function

  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property
  #End Region

End Class

#End Region

End Namespace
