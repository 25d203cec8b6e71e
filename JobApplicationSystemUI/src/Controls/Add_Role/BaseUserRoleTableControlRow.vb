' Binds one editable row of a user-role table to a UserRoleRecord and shows the row's user in a
' quick-selector popup with a delete button. On each request LoadData fetches the record by the
' key kept in view state, or makes a blank one. DataBind then fills the selector and records
' whether the row is new, and SaveData parses the chosen user back with GetUIData and stores it
' under the role of the enclosing RoleRecordControl. Deleting only hides the row and hands its key
' to the parent UserRoleTableControl, while Delete removes a stored row from the table. Saves and
' deletes set DataChanged and ResetData so that Control_PreRender reloads and rebinds inside a
' transaction.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.UI
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports Recaptcha

#End Region

  
Namespace Controls.Add_Role
  
Public Class BaseUserRoleTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Exposes this row's formula evaluation as a delegate that data-source code can call;
        ''' overload resolution binds it to the EvaluateFormula whose parameters match the delegate
        ''' type.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' This event handler is a placeholder for implementing event handling during the Init event.
            ' The Init event is raised at the time a TableControlRow is initialized.
            ' However, note that accessing Session variables or the Viewstate during Init does not function properly (You cannot assign expressions to control properties which 
            ' utilize either of these two objects.  If your expression uses the Session or Viewstate, use the Control_Load event handler
            ' Param "sender" is the object which fired this event (In this case the TableControlRow class)
            ' Param "e" is the argument object which holds extra information passed from the sender.

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The Load event is raised at the time a TableControlRow is loaded.
            ' Set the confirmation prompt and the event handlers for the controls on the row.
            ' Param "sender" is the object which fired this event (In this case the TableControlRow class)
            ' Param "e" is the argument object which holds extra information passed from the sender.

            DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' Handlers are attached in Load, before ASP.NET raises postback events, so the posted
            ' button click and selection change reach this row on the same request.
            AddHandler DeleteRowButton.Click, New ImageClickEventHandler(AddressOf DeleteRowButton_Click)
            AddHandler UserId0.SelectedIndexChanged, AddressOf UserId0_SelectedIndexChanged
        End Sub

        ''' <summary>
        ''' Chooses the record from RecordUniqueId: a key that is not blank after trimming reloads
        ''' the stored row from UserRoleTable, and a missing or whitespace-only key gives a new,
        ''' unsaved UserRoleRecord.
        ''' </summary>
        Public Overridable Sub LoadData() 
            If Not Me.RecordUniqueId Is Nothing AndAlso "" <> Me.RecordUniqueId.Trim Then
                Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
        
            ' A blank record makes this a new row; DataBind later finds IsCreated false and leaves
            ' IsNewRecord True.
            Me.DataSource = New UserRoleRecord()
           
        End Sub

        ' This method is called by the web page on which this webcontrol resides.
        Public Overrides Sub DataBind() 
            ' Base binding runs first, then control values held in session are cleared before the
            ' controls are filled from the record.
            MyBase.DataBind()
            
            'Bug 5007 Clear control values from Session 
            ClearControlsFromSession()
            ' Without a record nothing is bound, and IsNewRecord and RecordUniqueId keep their
            ' earlier values.
            If Me.DataSource Is Nothing Then
                Return
            End If
              
            ' For a each column which is not a foreign key, bind the textbox/select/literal to the value in the table row
            ' and add appropriate event handlers for events which occur on the databound controls.
            Me.SetUserId0()
            Me.SetUserIDLabel()
            Me.SetDeleteRowButton()
              
            ' A row counts as new until its record reports that it exists; only then is its
            ' primary key written as XML into RecordUniqueId, which LoadData, GetRecord and Delete
            ' read back on later requests.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID() IsNot Nothing Then
                    Me.RecordUniqueId = DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID().ToXmlString()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Picks the value for the user selector by priority: a value held in PreviousUIData under
        ''' the selector's ID, then the record's UserId0 when it is set, then nothing for an
        ''' existing record whose UserId0 is unset, and last the column default for a record not yet
        ''' created.
        ''' </summary>
        Public Overridable Sub SetUserId0() 
            
            Dim formulaEvaluator As FormulaEvaluator
            Dim value As String = Nothing
            
            If Me.PreviousUIData.ContainsKey(UserId0.ID) Then
                If Me.PreviousUIData(UserId0.ID) Is Nothing
                   value = Nothing
                Else
                   value = Me.PreviousUIData(UserId0.ID).ToString()
                End If
            ' If the DataSource is not null, get the value of the UserId0 column
            ElseIf DataSource IsNot Nothing AndAlso DataSource.UserId0Specified Then
                value = DataSource.UserId0.ToString()
            ElseIf (Me.DataSource IsNot Nothing) AndAlso (Me.DataSource.IsCreated = True) Then
                ' A saved record with no UserId0 stays blank instead of taking the column default,
                ' so the default only fills new rows.
                value = Nothing
            Else
                ' Otherwise, get the default value
                value = UserRoleTable.UserId0.DefaultValue            
            End If
                    
            ' An empty value resets the selector to the localized please-select entry, whose value
            ' is the same --PLEASE_SELECT-- marker passed to the popup below as its empty value.
            If value Is Nothing OrElse value = "" Then
                MiscUtils.ResetSelectedItem(Me.UserId0, New System.Web.UI.WebControls.ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            End If
            
            Me.UserId0.SetFieldMaxLength(50)
          
            Dim selectedListValues As New Dictionary(Of String, Object)
            formulaEvaluator = New FormulaEvaluator(Nothing)
             
            ' The database is queried only when the value matches neither an item's value nor an
            ' item's display text in the selector. For example, a value of 42 that is not listed
            ' leads to a lookup of the user whose UserId0 equals 42.
            If Not (value Is Nothing) AndAlso value.Trim <> "" AndAlso (Not MiscUtils.SetSelectedValue(Me.UserId0, value)) AndAlso (Not MiscUtils.SetSelectedDisplayText(Me.UserId0, value)) Then
                ' Get selected record's DDDisplayField from database.
                Dim filterUserId0_cv As ColumnValueFilter
                Dim filterUserId0_comp As CompoundFilter
                Dim getDDDisplayField_where As WhereClause
            
                ' The filter is one equality test on UserTable.UserId0, wrapped in an And compound
                ' that is then added to the where clause.
                filterUserId0_comp = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                getDDDisplayField_where = New WhereClause()
                filterUserId0_cv = New ColumnValueFilter(UserTable.UserId0, value, BaseFilter.ComparisonOperator.EqualsTo, False)
                filterUserId0_comp.AddFilter(filterUserId0_cv)
                        
                getDDDisplayField_where.AddFilter(filterUserId0_comp, CompoundFilter.CompoundingOperators.And_Operator)
                       
                Dim getDDDisplayField_orderBy As OrderBy = New OrderBy(False, False)
                Dim arr As UserRecord()
                ' Fetches at most one matching user, page 0 with page size 1. Any exception from
                ' the lookup is caught here, and the selector keeps whatever the reset above left
                ' in it.
                Try
                    ' Make query
                    arr = UserTable.GetRecords(getDDDisplayField_where, getDDDisplayField_orderBy, 0, 1)
                    Dim tableVariables As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
                      
                    ' Exactly one returned record is required; an empty or missing result leaves
                    ' the selector unchanged.
                    If Not arr Is Nothing AndAlso _
                              arr.Length = 1 Then
                        Dim record As UserRecord = arr(0)
                        Dim val As String = Nothing
                        Dim text As String = Nothing
                        If record.UserId0Specified Then
                               
                            val = record.UserId0.ToString()
                               
                            ' Display text comes from the foreign key's display-as formula only
                            ' when the column is an expandable non-composite foreign key with
                            ' display-as enabled. Otherwise, or when that text is empty, the user
                            ' record's own formatted UserId0 is used, and the raw key value is the
                            ' last resort.
                            Dim needToProcess As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.UserId0)
                            If needToProcess AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then
                                text = UserRoleTable.GetDFKA(record, UserRoleTable.UserId0)
                            End If
                            If Not needToProcess Or String.IsNullOrEmpty(text) Then
                                text = record.Format(UserTable.UserId0)
                            End If
                            If text Is Nothing OrElse text.Trim = "" Then 
                                text = val
                            End If
                             
                            ' Resets the selector to one item holding the found text and key, so
                            ' the current user shows even though the list was never loaded with
                            ' it.
                            MiscUtils.ResetSelectedItem(Me.UserId0, New System.Web.UI.WebControls.ListItem(text, val))
                        End If
                    End If
                Catch ex as Exception
                End Try
                
            End If
                
      
            ' quick selector link
            Dim quickSelectorURL As String = ModifyRedirectUrl("../User/User-QuickSelector.aspx", "", True)
            ' The relative URL is first expanded by this row's ModifyRedirectUrl, which has the
            ' page evaluate expressions with this row as context, and is then passed through the
            ' page's own ModifyRedirectUrl.
            quickSelectorURL = Me.Page.ModifyRedirectUrl(quickSelectorURL, "", True)
            
            ' The target is the selector's client ID, passed in clear. Every other popup setting
            ' (display formula, index field, empty value and text, selection mode and popup style)
            ' is encrypted by the page before it is appended.
            quickSelectorURL = quickSelectorURL & "?Target=" & Me.UserId0.ClientID & _
                "&Formula=" & Me.Page.Encrypt("= Lastname + "", "" + Firstname", True) & _
                "&IndexField=" & Me.Page.Encrypt("UserID", True) & _
                "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & _
                "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & _
                "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & _
                "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)
                
            ' Clicking the selector opens the popup instead of its native list and then returns
            ' false. The AutoPostBack flag is lowercased to a JavaScript boolean, so True becomes
            ' "true".
            Me.UserId0.Attributes("onClick") = [String].Concat("initializePopupPage(this, '", quickSelectorURL, "', ", Convert.ToString(Me.UserId0.AutoPostBack).ToLower(), ", event); return false;")
            
         End Sub

        ''' <summary>
        ''' Overridable hook that sets nothing, so UserIDLabel is left as the template renders it.
        ''' </summary>
        Public Overridable Sub SetUserIDLabel() 
            
        End Sub

        ' Alternative function (to "GetFormattedValue" and "Format") 
        ' that enumerates all the columns of the dataSource record to resolve  
        ' the name in the formula to the value to use in the expression.
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
            ByVal format As String, ByVal variables As IDictionary(Of String, Object),  _
            ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
           
            ' A caller's evaluator is reused, but its variables are cleared and refilled below, so
            ' values from an earlier evaluation never carry over into this one.
            If e Is Nothing Then 
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()
            If Not variables Is Nothing Then
                For Each key As String In variables.Keys
                    e.Variables.Add(key, variables(key))
                Next
            End If

            ' With no record supplied, the formula is evaluated against this row's own DataSource.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me 
            Dim val As Object = e.Evaluate(formula)
            ' A null result becomes an empty string, so callers never receive Nothing.
            If val Is Nothing Then
                Return ""
            End If

            ' A format is applied only when the formula has no Format( call of its own, so a
            ' formula that formats itself is not formatted twice. For example, "= Salary" with
            ' format "C" is formatted, while a formula containing Format( is returned as
            ' evaluated; an empty formula with a format is also formatted.
            If (Not String.IsNullOrEmpty(format)) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
                End If
            End If
            
            Return val.ToString()
    
        End Function
          
        ''' <summary>
        ''' Each shorter overload fills in defaults and ends in the six-argument version: no record
        ''' means this row's DataSource, no format, no variables, includeDS True and a new
        ''' evaluator.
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
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
              
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
                
        Public Overridable Sub RegisterPostback() 
            
        End Sub
        
        ' Noruntime data validation is generated because no validators were selected or there were errors getting the list of selected validators
        Public Overridable Sub SaveData()
            'The DataChanged property is set to true to cause a dataBind in the next Page_PreRender event
            Me.LoadData()
            ' LoadData has just re-read the row's record or made a new one, so the saved values
            ' come only from the posted controls through GetUIData. The parent role is found by ID
            ' anywhere on the page and loaded on demand; with no parent record, saving stops with
            ' the localized no-parent error before anything is written.
            Dim rec As RoleRecordControl = CType(Page.FindControlRecursively("RoleRecordControl"),RoleRecordControl)
            If Not IsNothing(rec) Then 
              If IsNothing(rec.DataSource) Then
                  rec.LoadData()
              End If
            End If

            If IsNothing(rec) OrElse IsNothing(rec.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            
            ' RoleID is copied from the parent on every save, so a saved row always belongs to the
            ' role being edited.
            Me.DataSource.RoleID = rec.DataSource.RoleID

            Me.Validate()

            Me.GetUIData()
            ' The record is saved and the parent table flagged for reload only when some value
            ' changed; the row itself is flagged either way.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()

                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If

            ' These flags make Control_PreRender reload and rebind this row later in the same
            ' request.
            Me.DataChanged = True
            Me.ResetData = True
                
        End Sub

        ' Get the data from the UI and place in the DataSource (the DB Record)
        ' This method calls a specific method for each column.
        Public Overridable Sub GetUIData()
            
            Me.GetUserId0()
                  
        End Sub

        Public Overridable Sub GetUserId0()
            
            ' Converts the selector's posted value, read through MiscUtils, into the record's
            ' UserId0 column.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), UserRoleTable.UserId0)
        End Sub

        ' Create a where clause for the filter specified in Add Filter Using Columns with
        ' comparison operator as "=" and filter type as "Variable"
        Public Overridable Function CreateWhereClause() as WhereClause
            ' Returning Nothing means this row adds no filter to any query.
            Return Nothing
        End Function
               
        ' Validate calls the user's input against the runtime requirements of the database.
        Public Overridable Sub Validate() 
            
        End Sub
          
        ' This delete records from the table which have been previously marked for deletion.
        Public Overridable Sub Delete() 
            
            ' A new row has no stored record or key, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If
            
            ' The key is rebuilt from the XML that DataBind stored in RecordUniqueId.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            
            UserRoleTable.DeleteRecord(pkValue)

            ' Flags the parent table so it reloads without the removed row.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
              
        End Sub

        ''' <summary>
        ''' Rebinding happens here, after the postback events have run, inside a transaction that
        ''' the Finally block always ends. Any exception is shown to the user as an alert rather
        ''' than rethrown.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try 
                DbUtils.StartTransaction
                                 
                RegisterPostback()
                
                ' Reloading is skipped when ErrorOnPage is set, so after a failed action the row
                ' keeps the values the user posted.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                
                    LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)      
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
        ''' Restores IsNewRecord and CheckSum from SaveViewState, so a row remembers across
        ''' postbacks whether it is new; missing or blank entries leave the current values in place.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Stored as the text of Boolean.ToString, "True" or "False", which Boolean.Parse in
            ' LoadViewState reads back.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
              
            Return MyBase.SaveViewState
        End Function
        
        Public Overridable Sub SetDeleteRowButton() 
            
        End Sub 

        ' event handler for ImageButton
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs) 
                
            
            Try
                DbUtils.StartTransaction
                ' When the page reports a refresh, the click does nothing.
                If Not Me.Page.IsPageRefresh Then
            
                    ' This code delete the row in the parent table (if it is is not a new record).    Then set the Visible property to false.
                    ' The the row is hidden, then when row are added, we search for a hidden rows and used it instead.
                    Dim parentTableControl As UserRoleTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"),UserRoleTableControl)
                    ' An existing row is queued on the parent for deletion, while a new row is
                    ' only hidden. The record is not removed here, and the parent recalculates its
                    ' formula controls without this row.
                    If Not IsNothing(parentTableControl) Then
                        If Not Me.IsNewRecord Then
                            ' The cast requires this row to be the UserRoleTableControlRow
                            ' subclass, which is the type the parent queues.
                            parentTableControl.AddToDeletedRecordIds(CType(Me, UserRoleTableControlRow))
                        End If
                        Me.Visible = False
                        parentTableControl.SetFormulaControls()
                    End If
                End If
                  
            Catch ex As Exception
                ' On error the page transaction is rolled back and ErrorOnPage is set, which also
                ' stops Control_PreRender from rebinding.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)


            Finally
                DbUtils.EndTransaction
            End Try
             
        End Sub
          
        ' event handler for Select
        Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs) 
            
            
        End Sub
         
        ''' <summary>
        ''' Values keyed by control ID that SetUserId0 prefers over the record's own value when
        ''' binding.
        ''' </summary>
        Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set
                Me._PreviousUIData = value
            End Set
        End Property
        
        ''' <summary>
        ''' Holds the row's primary key as XML in view state under a fixed key, so the row can find
        ''' its record again on postback.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseUserRoleTableControlRow_Rec"),String)
            End Get
            Set
                ViewState("BaseUserRoleTableControlRow_Rec") = Value
            End Set
        End Property
        
        ''' <summary>
        ''' Typed view over the base _DataSource; the getter casts, so only a UserRoleRecord or
        ''' Nothing may be stored in it.
        ''' </summary>
        Public Overloads Property DataSource() As UserRoleRecord
            Get
                Return CType(Me._DataSource, UserRoleRecord)
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property
        
        Private _checkSum As String
         
        ''' <summary>
        ''' Round-tripped through view state by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set
                Me._checkSum = value
            End Set
        End Property

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer 
        
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer
        
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set
                Me._DisplayLastPage = Value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
        
        ' Return reference to controls
        Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
             Get
                    ' Each control accessor searches the row's control tree by ID on every call
                    ' instead of caching the result.
                    Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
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
    
            ''' <summary>
            ''' Has the page evaluate expressions in the URL with this row as context.
            ''' </summary>
            Public Overrides Function ModifyRedirectUrl(url As string, arg As string, bEncrypt as Boolean) As String 
                Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
            End Function

            ''' <summary>
            ''' With includeSession True the page evaluates the URL; with False this row's own
            ''' EvaluateExpressions runs with session values excluded.
            ''' </summary>
            Public Overrides Function ModifyRedirectUrl(url As String , arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
                If includeSession Then
                    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
                End If
                Return Me.EvaluateExpressions(url, arg, bEncrypt, False)
            End Function  

            ''' <summary>
            ''' Expressions in braces need a record. If neither DataSource nor the key lookup gives
            ''' one and the URL contains "{", the localized not-initialized error is thrown, and a
            ''' failing lookup counts as no record. A URL without braces, such as the quick-selector
            ''' path, passes even with no record.
            ''' </summary>
            Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
                Dim rec As UserRoleRecord = Nothing
                Try
                    rec = Me.GetRecord()
                Catch ex As Exception
                End Try

                If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
                End If

                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            End Function

            Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
                Dim rec As UserRoleRecord = Nothing
                Try
                    rec = Me.GetRecord()
                Catch ex As Exception
                End Try

                If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
                    Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
                End If

                ' The includeSession flag picks the evaluation overload: True uses the default
                ' one, False passes False to exclude session values.
                If includeSession Then
                    Return EvaluateExpressions(url, arg, rec, bEncrypt)
                Else
                    Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
                End If
            End Function

            ''' <summary>
            ''' Prefers the in-memory record and falls back to reading by the view-state key. Unlike
            ''' LoadData, it does not reject a blank key, and it never creates a new record.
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

            ''' <summary>
            ''' Shadows the base Page with the application page type, giving the members used above
            ''' for resources, encryption, expressions and transactions; the cast throws on any
            ''' other page type.
            ''' </summary>
            Public Shadows ReadOnly Property Page() As BaseApplicationPage
                Get
                    Return CType(MyBase.Page, BaseApplicationPage)
                End Get
            End Property

    End Class
   
End Namespace
