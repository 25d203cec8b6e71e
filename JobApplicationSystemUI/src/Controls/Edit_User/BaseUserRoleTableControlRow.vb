' Binds one UserRoleRecord to a row of the user edit page's role grid, showing it through a RoleID
' quick selector with delete and edit image buttons. LoadData gets the record either by the key
' held in view state as RecordUniqueId or as a new unsaved record, and DataBind pushes it into the
' controls. PreRender repeats that LoadData/DataBind pair on a page refresh or when DataChanged or
' ResetData is set, unless the page already has an error. SaveData reloads the record, takes
' UserId0 from the page's UserRecordControl, parses the selector back and saves only changed
' values, then flags the parent UserRoleTableControl to reload. The delete button hides the row
' and queues its key with the parent table, while Delete removes the record from the database at
' once.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data


#End Region

  
Namespace Controls.Edit_User

Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

#Region "Section 1: Do not modify this section."

        ''' <summary>
        ''' Wraps the six-argument EvaluateFormula overload in the BaseClasses delegate type, so
        ''' code that only holds the delegate can still evaluate formulas against this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The confirm text comes from the "DeleteRecordConfirm" resource. If the user cancels,
            ' the script returns false and the button does not post back.
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' The handlers are attached in code rather than in markup, so they must be added again
            ' on every request. ASP.NET raises postback events after Load, so attaching them here
            ' is early enough.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
            AddHandler Me.RoleID.SelectedIndexChanged, AddressOf RoleID_SelectedIndexChanged
        End Sub

        ''' <summary>
        ''' A Nothing or blank RecordUniqueId means no stored row exists yet, so a fresh
        ''' UserRoleRecord is used. Any other value is looked up as a key through
        ''' UserRoleTable.GetRecord.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            Me.DataSource = New UserRoleRecord()
        End Sub

        ''' <summary>
        ''' The Set* calls run before IsNewRecord is recomputed. A record reports IsCreated only
        ''' once it exists in storage. For such a record, RecordUniqueId is refreshed from its ID as
        ''' XML, so later LoadData, GetRecord and Delete calls find the same row. With no DataSource
        ''' the method returns and leaves the controls as they were.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Me.ClearControlsFromSession()

            If Me.DataSource Is Nothing Then
                Return
            End If

            SetRoleID()
            SetRoleIDLabel()
            SetDeleteRowButton()
            SetEditRowButton()

            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If
        End Sub

        ''' <summary>
        ''' An earlier UI value takes precedence, then the stored RoleID. A saved record without a RoleID shows nothing
        ''' selected, and a new record gets the column's default value.
        ''' </summary>
        Public Overridable Sub SetRoleID()
            Dim selectedValue As String = Nothing

            ' If the key is present, it wins even when its stored value is Nothing. In that case
            ' the selection is cleared instead of falling back to the record's RoleID.
            If Me.PreviousUIData.ContainsKey(Me.RoleID.ID) Then
                If Me.PreviousUIData(Me.RoleID.ID) Is Nothing Then
                    selectedValue = Nothing
                Else
                    selectedValue = Me.PreviousUIData(Me.RoleID.ID).ToString()
                End If
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.RoleIDSpecified Then
                selectedValue = Me.DataSource.RoleID.ToString()
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                selectedValue = Nothing
            Else
                selectedValue = UserRoleTable.RoleID.DefaultValue
            End If

            ' An empty selection resets the selector to the "Please select" item. That item uses
            ' the sentinel value "--PLEASE_SELECT--", which is also sent to the popup below as
            ' EmptyValue.
            If selectedValue Is Nothing OrElse selectedValue = "" Then
                MiscUtils.ResetSelectedItem(Me.RoleID, New System.Web.UI.WebControls.ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            End If

            Me.RoleID.SetFieldMaxLength(50)

            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
            Dim evaluator As New FormulaEvaluator(Nothing)

            ' Because AndAlso short-circuits, SetSelectedValue is tried first.
            ' SetSelectedDisplayText runs only if that fails. RoleTable is queried only when the
            ' value matches neither an item value nor an item's display text.
            If Not selectedValue Is Nothing AndAlso selectedValue.Trim <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.RoleID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.RoleID, selectedValue) Then
                Dim filter As New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim whereClause As New WhereClause()
                filter.AddFilter(New ColumnValueFilter(RoleTable.RoleID, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
                whereClause.AddFilter(filter, CompoundFilter.CompoundingOperators.And_Operator)

                Try
                    ' Reads at most one matching RoleRecord: page index 0 with a page size of 1.
                    Dim rc() As RoleRecord = RoleTable.GetRecords(whereClause, New OrderBy(False, False), 0, 1)
                    Dim vars As IDictionary(Of String, Object) = New Dictionary(Of String, Object)()
                    If Not rc Is Nothing AndAlso rc.Length = 1 Then
                        Dim itemValue As RoleRecord = rc(0)
                        Dim cvalue As String = Nothing
                        Dim fvalue As String = Nothing
                        If itemValue.RoleIDSpecified Then
                            cvalue = itemValue.RoleID.ToString()
                            ' The display text is picked in order. GetDFKA is used when RoleID is
                            ' an expandable non-composite foreign key with display-as applied.
                            ' Otherwise, or if that result is empty, the formatted RoleName is
                            ' used, and the raw id is the last resort. Example: id "3" with
                            ' RoleName "Admin" becomes an item with text "Admin" and value "3".
                            ' With a blank RoleName it becomes text "3" and value "3".
                            Dim isExpandableNonCompositeForeignKey As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.RoleID)
                            If isExpandableNonCompositeForeignKey AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then
                                fvalue = UserRoleTable.GetDFKA(itemValue, UserRoleTable.RoleID)
                            End If
                            If (Not isExpandableNonCompositeForeignKey) Or (String.IsNullOrEmpty(fvalue)) Then
                                fvalue = itemValue.Format(RoleTable.RoleName)
                            End If

                            If fvalue Is Nothing OrElse fvalue.Trim() = "" Then
                                fvalue = cvalue
                            End If
                            ' Puts the looked-up role in as the selected item, so a role missing
                            ' from the current list still shows correctly.
                            MiscUtils.ResetSelectedItem(Me.RoleID, New System.Web.UI.WebControls.ListItem(fvalue, cvalue))
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

            ' The Role quick-selector URL passes through the row's expression handling and then
            ' the page's. Every query value except Target is encrypted. Target is the selector's
            ' ClientID, which tells the popup which control to fill.
            Dim url As String = Me.ModifyRedirectUrl("../Role/Role-QuickSelector.aspx", "", True)
            url = Me.Page.ModifyRedirectUrl(url, "", True)

            url = url & "?Target=" & Me.RoleID.ClientID & _
                "&DFKA=" & Me.Page.Encrypt("RoleName", True) & _
                "&IndexField=" & Me.Page.Encrypt("RoleID", True) & _
                "&EmptyValue=" & Me.Page.Encrypt("--PLEASE_SELECT--", True) & _
                "&EmptyDisplayText=" & Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) & _
                "&Mode=" & Me.Page.Encrypt("FieldValueSingleSelection", True) & _
                "&RedirectStyle=" & Me.Page.Encrypt("Popup", True)

            ' Convert.ToString(True) gives "True", and ToLower turns it into the JavaScript
            ' literal true. The trailing "return false" stops the click from going further after
            ' the popup opens.
            Me.RoleID.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(Me.RoleID.AutoPostBack).ToLower() & ", event); return false;"
        End Sub

        Public Overridable Sub SetRoleIDLabel()
        End Sub

        ''' <summary>
        ''' The evaluator's variables are cleared on every call, so a passed-in evaluator loses any
        ''' variables it already held. Only the supplied dictionary is copied in. With no record
        ''' given, the row's own DataSource is used. A Nothing result becomes "". The format is
        ''' applied only when the formula has no "Format(" call of its own. For example, a formula
        ''' containing "Format(" returns result.ToString() unchanged even when format is given.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            e.Variables.Clear()

            Dim resultObj As Object

            If Not variables Is Nothing Then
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
            If resultObj Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(resultObj, format)
                End If
            End If

            Return resultObj.ToString()
        End Function

        ''' <summary>
        ''' Each shorter overload forwards to the six-argument version. An omitted includeDS
        ''' defaults to True, and an omitted evaluator is passed as Nothing, so a new
        ''' FormulaEvaluator is created.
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

        Public Overridable Sub SaveData()
            ' LoadData runs first so the edits are applied to a fresh copy of the stored record,
            ' or to a new record when no key is held.
            Me.LoadData()

            ' The parent is found by searching the whole page for the ID "UserRecordControl". If
            ' its record isn't loaded it is loaded here. If it is still missing, the save stops
            ' with Err:NoParentRecId before anything is written.
            Dim parentCtrl As UserRecordControl = CType(Me.Page.FindControlRecursively("UserRecordControl"), UserRecordControl)

            If Not IsNothing(parentCtrl) AndAlso IsNothing(parentCtrl.DataSource) Then
                parentCtrl.LoadData()
            End If
            If IsNothing(parentCtrl) OrElse IsNothing(parentCtrl.DataSource) Then
                Throw New Exception(Me.Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If

            ' Copying UserId0 from the parent record ties this user-role row to the user being
            ' edited. This must happen before the UI values are read and the change check runs.
            Me.DataSource.UserId0 = parentCtrl.DataSource.UserId0

            Me.Validate()
            Me.GetUIData()

            ' Save runs only when some value changed, and only then is the parent table told to
            ' reload. The row's own flags below are set either way, so PreRender rebinds it.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If

            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            GetRoleID()
        End Sub

        Public Overridable Sub GetRoleID()
            ' Reads the selector's posted value from the request and parses it into the record's
            ' RoleID column.
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), UserRoleTable.RoleID)
        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause
            Return Nothing
        End Function

        Public Overridable Sub Validate()
        End Sub

        Public Overridable Sub Delete()
            ' A new row has no database record, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If

            ' The key comes from the XML form stored in RecordUniqueId by DataBind. After the
            ' delete, the parent table is flagged so it reloads without this row.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            UserRoleTable.DeleteRecord(pkValue)

            CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()
                ' Skipping the reload when ErrorOnPage is set keeps the user's posted input on
                ' screen. Any exception becomes a script alert instead of a page failure, and
                ' EndTransaction always runs in Finally.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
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
            ' IsNewRecord travels in view state as "True" or "False" and is read back with
            ' Boolean.Parse. A missing or blank entry leaves the current value in place, and
            ' CheckSum is handled the same way.
            Dim newRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If Not newRecordValue Is Nothing AndAlso newRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(newRecordValue)
            End If

            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Both values are written before the base call so they are included in the state it
            ' returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetDeleteRowButton()
        End Sub

        Public Overridable Sub SetEditRowButton()
        End Sub

        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction()

                ' A page refresh repeats an earlier post, so it is ignored here to avoid queuing
                ' the same deletion twice.
                If Not Me.Page.IsPageRefresh Then
                    Dim tc As UserRoleTableControl = CType(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl)
                    If Not IsNothing(tc) Then
                        ' Only rows that exist in storage are queued with the parent table. A new
                        ' row is just hidden. This handler deletes nothing itself, and
                        ' SetFormulaControls lets the table refresh its formula controls now that
                        ' this row is hidden.
                        If Not Me.IsNewRecord Then
                            tc.AddToDeletedRecordIds(CType(Me, UserRoleTableControlRow))
                        End If
                        Me.Visible = False
                        tc.SetFormulaControls()
                    End If
                End If
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                ' Setting ErrorOnPage also stops the PreRender reload, so the page keeps its
                ' current state after the alert.
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
        End Sub

        Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            ' ModifyRedirectUrl replaces {PK} with this row's key. If no record can be found,
            ' EvaluateExpressions throws, the catch below cancels the redirect and an alert is
            ' shown. A RedirectStyle from the current request is passed on to the edit page.
            Dim url As String = "../UserRole/Edit-UserRole.aspx?UserRole={PK}"

            If Me.Page.Request("RedirectStyle") <> "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

            Dim shouldRedirect As Boolean = True

            Try
                DbUtils.StartTransaction()
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

            If shouldRedirect Then
                ' Controls are saved to session before redirecting, so their values can be
                ' restored when the user returns.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
        End Sub

#End Region

#Region "Section 2: You may modify this section by adding code, but do not remove any existing code. Do not change method names or parameters."
    
          ''' <summary>
          ''' Earlier UI values keyed by control ID. SetRoleID checks this table before the record,
          ''' and it starts out empty.
          ''' </summary>
          Public Overridable Overloads Property PreviousUIData() As Hashtable
             Get
                 Return Me._PreviousUIData
             End Get
             Set(ByVal value As Hashtable)
                 Me._PreviousUIData = value
             End Set
          End Property
        Private _PreviousUIData As New Hashtable

        ''' <summary>
        ''' Kept in view state under a key specific to this class, so the row's record key, in XML
        ''' form, survives postbacks.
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
          ''' Shadows the base property to give a typed UserRoleRecord, and both read the same
          ''' _DataSource field. Under CType, a record of another class in that field raises
          ''' InvalidCastException here.
          ''' </summary>
          Public Shadows Property DataSource() As UserRoleRecord
             Get
                 Return CType(Me._DataSource, UserRoleRecord)
             End Get
             Set(ByVal value As UserRoleRecord)
                 Me._DataSource = value
             End Set
          End Property
          
          ''' <summary>
          ''' Round-tripped through view state by SaveViewState and LoadViewState.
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
          ''' Unlike RecordUniqueId, these paging values are plain fields. They are not in view
          ''' state, so they start at their defaults on each request.
          ''' </summary>
          Public Property TotalPages() As Integer
             Get
                 Return Me._TotalPages
             End Get
             Set(Value As Integer)
                 Me._TotalPages = Value
             End Set
          End Property
          Private _TotalPages As Integer
        
          Public Property PageIndex() As Integer
             Get
                 Return Me._PageIndex
             End Get
             Set(Value As Integer)
                 Me._PageIndex = Value
             End Set
          End Property
          Private _PageIndex As Integer
        
          Public Property DisplayLastPage() As Boolean
             Get
                 Return Me._DisplayLastPage
             End Get
             Set(Value As Boolean)
                 Me._DisplayLastPage = Value
             End Set
          End Property
          Private _DisplayLastPage As Boolean
             
          ''' <summary>
          ''' Every read repeats the recursive search by control ID, and the result is not cached.
          ''' </summary>
          Public ReadOnly Property DeleteRowButton() As WebControls.ImageButton
             Get
                 Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), WebControls.ImageButton)
             End Get
          End Property
      
          Public ReadOnly Property EditRowButton() As WebControls.ImageButton
             Get
                 Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), WebControls.ImageButton)
             End Get
          End Property
      
          Public ReadOnly Property RoleID() As BaseClasses.Web.UI.WebControls.QuickSelector
             Get
                 Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), BaseClasses.Web.UI.WebControls.QuickSelector)
             End Get
          End Property
      
          Public ReadOnly Property RoleIDLabel() As WebControls.Literal
             Get
                 Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), WebControls.Literal)
             End Get
          End Property
      
          Public ReadOnly Property SelectRow1() As WebControls.CheckBox
             Get
                 Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), WebControls.CheckBox)
             End Get
          End Property
      

        ''' <summary>
        ''' The three-argument form hands expansion to the page with this row as context. The
        ''' four-argument form uses the row's own EvaluateExpressions.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As UserRoleRecord = Nothing
            Try 
                rec = Me.GetRecord()
            Catch __ex As Exception
            End Try
            ' A URL without "{" needs no record, so rec may be Nothing. One with a placeholder,
            ' such as "Edit-UserRole.aspx?UserRole={PK}", fails with Err:RecDataSrcNotInitialized
            ' when no record is available.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As UserRoleRecord = Nothing
            Try 
                rec = Me.GetRecord()
            Catch __ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, the overload with a trailing false is called instead
            ' of the default one.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End Function

        Public Overridable Function GetRecord() As UserRoleRecord 
             ' The loaded DataSource comes first. Otherwise the record is fetched by
             ' RecordUniqueId, and Nothing is returned when neither is available.
             If Not Me.DataSource Is Nothing Then
                 Return Me.DataSource
             End If
      
             If Not Me.RecordUniqueId Is Nothing Then
                 Return UserRoleTable.GetRecord(Me.RecordUniqueId, True)
             End If

             Return Nothing

        End Function

        Public ReadOnly Property [Page]() As BaseApplicationPage
            Get
                ' Retypes the base Page as BaseApplicationPage. Under CType, hosting the row on
                ' any other page type raises InvalidCastException.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

End Class
  
End Namespace
