#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_User

Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to this instance, so formula evaluation started from the data source runs against
        ''' this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
        '''<summary>
        ''' This is a holder for values that are loaded from the data source
        ''' before any changes from the UIData are applied.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
  
        ''' <summary>
        ''' Starts as an empty table, so the ContainsKey lookup in SetRoleID works before anything
        ''' has been stored.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable
        
        ' Key to use with ViewState for saving/retrieving the RecordUniqueId
        Public Property RecordUniqueId() As String
            Get
                ' Kept in ViewState so the record key survives postbacks. LoadData, Delete and
                ' GetRecord all rely on it, and a blank or whitespace key means an unsaved row.
                Return CType(Me.ViewState("BaseUserRoleTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseUserRoleTableControlRow_Rec") = value
            End Set
        End Property
      
        ' Returns the datasource record as UserRoleRecord.
        Public Shadows Property DataSource() As UserRoleRecord
            Get
                Return CType(Me._DataSource, UserRoleRecord)
            End Get
            Set(ByVal value As UserRoleRecord)
                Me._DataSource = value
            End Set
        End Property
  
        Private _checkSum As String
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

    
        Public Property TotalPages() As Integer

            Get
                Return _TotalPages
            End Get
            Set(ByVal Value As Integer)
                _TotalPages = Value
            End Set
        End Property
        

        Private _TotalPages As Integer

    
        Public Property PageIndex() As Integer

            Get
                Return _PageIndex
            End Get
            Set(ByVal Value As Integer)
                _PageIndex = Value
            End Set
        End Property
        

        Private _PageIndex As Integer

    
        Public Property DisplayLastPage() As Boolean

            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal Value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property
        

        Private _DisplayLastPage As Boolean

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            
            ' Show confirmation message on Click
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' Setup the event handlers.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.RoleID.SelectedIndexChanged, AddressOf RoleID_SelectedIndexChanged

        End Sub

        Public Overridable Sub LoadData()
            ' LoadData reads database data and assigns it to UI controls.
            ' Separately, DataBind (called later) moves data from the DataSource to the UI controls
            ' for final presentation (the Render phase).

            ' Customarily, LoadData loads from the database only data not already loaded
            ' in the DataSource.
  
            ' Read data from database. Returns an empty record if no data is found.
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' A stored key always wins. The record is read from the database and no blank
                ' record is created.
                Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            
            ' With no key, the row is treated as unsaved and gets a fresh record to fill in.
            Me.DataSource = New UserRoleRecord()
  
        End Sub

        Public Overrides Sub DataBind() 
            ' The DataBind method binds data from the DataSource to each of the UI controls.
            ' However DataBind does not recurse to sub controls - they must
            ' be called explicitly.

            MyBase.DataBind()
            ClearControlsFromSession()
               
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without a DataSource the controls keep their current content, and IsNewRecord
                ' and RecordUniqueId stay unchanged.
                Return
            End If

            ' Call the Set methods for each controls on the panel
    
            Me.SetRoleID()
            Me.SetRoleIDLabel()
            Me.SetDeleteRowButton()

            ' IsNewRecord becomes False only for records that already exist. Delete and
            ' DeleteRowButton_Click skip rows where it is still True.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                
                If Not Me.DataSource.GetID() Is Nothing Then
                    ' The key is stored as XML so that Delete can rebuild it with
                    ' KeyValue.XmlToKey.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

            Dim bindingComplete as Boolean = False

        End Sub

        ' To customize, override this method in UserRoleTableControlRow.

        Public Overridable Sub SetRoleID()
            Dim value As String = Nothing

            If Me.PreviousUIData.ContainsKey(Me.RoleID.ID) Then
                If Me.PreviousUIData(Me.RoleID.ID) Is Nothing Then
                    value = Nothing
                Else
                    value = Me.PreviousUIData(Me.RoleID.ID).ToString()
                End If
            ' Order of precedence: the value kept from the previous request, then a RoleID set on the
            ' record. A saved record with no RoleID gives no value. No record, or an unsaved one, gets
            ' the column default.
            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.RoleIDSpecified Then
                value = Me.DataSource.RoleID.ToString()

            ElseIf Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then
                value = Nothing
            Else
                value = CType(UserRoleTable.RoleID, BaseColumn).DefaultValue
            End If
            
            ' An empty value selects the "--PLEASE_SELECT--" item, the same value the quick
            ' selector is given as EmptyValue.
            If value Is Nothing OrElse value = "" Then

                MiscUtils.ResetSelectedItem(Me.RoleID, New ListItem((CType(Me.Page,BaseApplicationPage)).GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
                    
            End If
  
            Me.RoleID.SetFieldMaxLength(50)
        
            Dim variables As System.Collections.Generic.IDictionary(Of String, Object) = New System.Collections.Generic.Dictionary(Of String, Object)

            Dim evaluator As FormulaEvaluator = New FormulaEvaluator(Nothing)

        
            ' The value matches neither an item value nor a display text. It is looked up in the
            ' Role table and added as an item, so a role missing from the current list still
            ' shows.
            If Not value Is Nothing _
                        AndAlso value.Trim <> "" _
                        AndAlso Not MiscUtils.SetSelectedValue(Me.RoleID, value) _
                        AndAlso Not MiscUtils.SetSelectedDisplayText(Me.RoleID, value) Then
                ' The value to be set is not in the list.

                Dim joinFilter As BaseClasses.Data.CompoundFilter = New BaseClasses.Data.CompoundFilter()
                Dim wc As WhereClause = New WhereClause()
                      
                joinFilter.AddFilter(New ColumnValueFilter(RoleTable.RoleID, value, BaseFilter.ComparisonOperator.EqualsTo, False))
                wc.AddFilter(joinFilter, CompoundFilter.CompoundingOperators.And_Operator)
                Dim rec() As RoleRecord
           
                ' Any lookup failure is swallowed, and the picker is left without the value.
                Try
                    ' Asks for at most one record (start 0, length 1). Only an exact single match
                    ' is used.
                    rec = RoleTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
                    variables = New System.Collections.Generic.Dictionary(Of String, Object)
                    If Not rec Is Nothing AndAlso rec.Length = 1 Then
                        Dim roleRec As RoleRecord = rec(0)
                        Dim val As String = Nothing
                        Dim disp As String = Nothing
                        
                        If roleRec.RoleIDSpecified Then
                            val = roleRec.RoleID.ToString()
                            ' Display text is chosen in this order: the display-as text when the
                            ' key is expandable and marked display-as, then the formatted
                            ' RoleName, then the raw ID if still blank.
                            Dim isExpandable As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.RoleID)
                            If isExpandable AndAlso BaseUserRoleTable.RoleID.IsApplyDisplayAs Then
                                disp = UserRoleTable.GetDFKA(roleRec, UserRoleTable.RoleID)
                            End If

                            If (Not isExpandable) Or String.IsNullOrEmpty(disp) Then
                                disp = roleRec.Format(RoleTable.RoleName)
                            End If

                            If disp Is Nothing OrElse disp.Trim() = "" Then
                                disp = val
                            End If
                            MiscUtils.ResetSelectedItem(RoleID, New ListItem(disp, val))
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If

            ' Load the QuickSeach 
            Dim url As String = ModifyRedirectUrl("../Role/Role-QuickSelector.aspx","",True)
            ' A second pass, so the page also gets to resolve expressions after this row has.
            url = Page.ModifyRedirectUrl(url,"",True)
            ' Target carries the selector's client ID unencrypted. Every other parameter goes
            ' through Page.Encrypt.
            url = url & "?Target=" & Me.RoleID.ClientID & "&DFKA=" & Page.Encrypt("RoleName", True) & "&IndexField=" & Page.Encrypt("RoleID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
            ' Returning false suppresses the selector's own click and opens the popup instead.
            ' AutoPostBack is passed as a lowercase JavaScript boolean, for example "true".
            Me.RoleID.Attributes("onClick") = "initializePopupPage(this, '" & url & "', " & Convert.ToString(Me.RoleID.AutoPostBack).ToLower() & ", event); return false;"
        
        End Sub
        
        ' To customize, override this method in UserRoleTableControlRow.

        Public Overridable Sub SetRoleIDLabel()
        End Sub

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            
            ' A caller-supplied evaluator is reused, but its variables are cleared first so values
            ' from an earlier call never carry over.
            If e Is Nothing Then

                e = New FormulaEvaluator(Nothing)
        
            End If
                
            e.Variables.Clear()
                
            If Not variables Is Nothing Then

                For Each de As System.Collections.Generic.KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(de.Key, de.Value)
                Next

            End If
            
            ' When no record is passed in, the row's own DataSource is used.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource    
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            
            e.CallingControl = Me

            Dim obj As Object = e.Evaluate(formula)
            ' A Nothing result comes back as "", so callers never receive Nothing.
            If obj Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) Then
                ' Format is applied only when the formula does not call Format( itself, which
                ' avoids formatting twice. For example, formula "Format(Salary, ""C"")" with
                ' format "N2" returns the formula's own result unchanged.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(obj, format)
                End If
            End If
            Return obj.ToString
            
        End Function

        ''' <summary>
        ''' The shorter overloads default includeDS to True and create a new evaluator.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

        Public Overridable Sub RegisterPostback()
              
            
            ' To force postback on some control events, insert
            ' the following line in the RegisterPostback method of UserRoleTableControlRow.vb:
            
            ' e.g.:
            '  Page.RegisterPostbackControl(SomeButton)

            
        End Sub

        ''' <summary>
        ''' Loads the row record, links it to the parent user, copies the picker value in, and saves
        ''' only if something changed.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Implement the Save Logic for UserRoleTableControlRow.

            LoadData()
            
            ' Install code that sets Foreign key field to UserTable.UserId0 in the record 
            ' UserRoleRecord.UserId0.

            Dim parentControl As UserRecordControl = CType(Page.FindControlRecursively("UserRecordControl"), UserRecordControl)
            ' The parent may be present but not yet loaded. It is loaded here so its UserId0 can
            ' be read.
            If Not IsNothing(parentControl) AndAlso IsNothing(parentControl.DataSource) Then
                parentControl.LoadData()
            End If

            If IsNothing(parentControl) OrElse IsNothing(parentControl.DataSource) Then
                ' Without a parent record there is no UserId0 to link to, so the save is aborted.
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If

            Me.DataSource.UserId0 = parentControl.DataSource.UserId0
                
            ' Validate the data before saving
            Me.Validate()
            ' Reads the posted picker value into DataSource.
            GetUIData()

            ' Unchanged records are not written. After a real save the table control is flagged to
            ' reload.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = true
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = true
              
            End If

         
            ' Set even when nothing was saved, so PreRender reloads this row.
            Me.DataChanged = True
            Me.ResetData = True
        
        End Sub
        
        Public Overridable Sub GetUIData()
                
            Me.GetRoleID()
              
        End Sub

        Public Overridable Sub GetRoleID()
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), UserRoleTable.RoleID)
        End Sub

        ''' <summary>
        ''' Always returns Nothing. Rows are loaded by key, never by a filter.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
 
            Dim needWhereClause As Boolean = False
            Dim needAddOperator As Boolean = False
            
            Return Nothing
        End Function

         
        Public Overridable Sub Validate() 
            ' Add custom validation code here by setting args.IsValid = false for invalid cases.
            ' Get the error message by using: GetResourceValue("FilterName-ErrorMessage", "JobApplicationSystem")
            
        End Sub

        Public Overridable Sub Delete()
            ' Delete the data source record.

            If Me.IsNewRecord Then
                ' A new row has nothing in the database to delete.
                Return
            End If

            ' Rebuilds the key from the XML stored during DataBind.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      
            BaseUserRoleTable.DeleteRecord(pkValue)
   
            ' Flags the table control so it reloads without the deleted row.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = true
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = true
        
        End Sub

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' PreRender event is raised just before page is being 
            ' displayed. Add your control state maintenance code here to override 
            ' the default control state maintenance provided by ASP.NET
      
            Try   
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Skipped when ErrorOnPage is set, so a failed request does not replace the posted
                ' values with data reloaded from the database.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data so that everything is in sync
                    ' in case some other control changed the data.
                    ' In DataBind, all the other controls are populated with the same
                    ' data from the database or DataCache.
  
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Errors are shown as a client-side alert instead of failing the page. The
                ' transaction is still ended in Finally.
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

            ' Blank entries leave IsNewRecord and CheckSum at their current values.
            Dim isNewRecordText As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub
  
        Protected Overrides Function SaveViewState() As Object
            ' Written before MyBase.SaveViewState so that both values are included in the state it
            ' saves.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function


        Public Overridable Sub SetDeleteRowButton()

        End Sub
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
                ' Ignored on a page refresh, so a re-posted click does not queue the delete a
                ' second time.
                If Not Me.Page.IsPageRefresh Then
                  
                    ' Locate the instance of the table control for this row.
                    Dim tc As UserRoleTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl)
                    If Not IsNothing(tc) Then
                        If Not Me.IsNewRecord Then
                            ' Saved rows are queued on the table control rather than deleted here.
                            ' A new row is only hidden.
                            tc.AddToDeletedRecordIds(CType(Me, UserRoleTableControlRow))
                        End If
                       
                        Me.Visible = False 
  
                        tc.SetFormulaControls()

                    End If
          
                End If
            Catch ex As Exception
                ' Setting ErrorOnPage also stops PreRender from reloading this row.
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
    
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
          
        Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
    
            ' Enter your code here
        End Sub

        '
        '  Some useful properties
        '
        '  Page
        '     - returns a reference to the web page that contains this control
        '
        '  DataChanged , ResetData, ErrorOnPage
        '      - public shared members that you can access to adjust how the 
        '	     framework re-loads a page. Generally, these
        '        are set by one RowUserControl in the process of processing a web event.
        '
    
      
        '
        '
        ' The following event handlers are available. Just type the code. VS.NET IDE
        ' will automatically have the correct entries for the event handlers.
    
        '
        ' Override "Control_Load" to add code that executes on each page request
        ' after the server control is fully initialized.
    

        ''' <summary>
        ''' To customize, override this method in BaseUserRoleTableControlRow
        ''' Returns a reference to the DeleteRowButton control on UserRoleTableControlRow.
        ''' </summary>
        Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                ' Looked up by ID on every access. It returns Nothing if the template has no such
                ' control.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton") , System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
          
        ''' <summary>
        ''' Type: System.String
        ''' Use: Renders a quick select field to select values for ID
        ''' </summary>
        Public ReadOnly Property RoleID() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID") , BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property
          
        ''' <summary>
        ''' Type: System.String
        ''' Use: Use for displaying a label
        ''' </summary>
        Public ReadOnly Property RoleIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel") , System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        ''' <summary>
        ''' To customize, override this method in BaseUserRoleTableControlRow
        ''' Returns a reference to the SelectRow1 control on UserRoleTableControlRow.
        ''' </summary>
        Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1") , System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
             
        Public Overrides Function ModifyRedirectUrl(url As String, arg as String , bEncrypt as Boolean) as String
            ' Both overloads hand this row to the page's expression evaluation.
            Return Page.EvaluateExpressions(url,arg,bEncrypt,Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg as String, bEncrypt as Boolean, includeSession as Boolean) as String
            Return Page.EvaluateExpressions(url,arg,bEncrypt,Me,includeSession)
        End Function
        Public Overrides Function EvaluateExpressions(url As string, arg as String, bEncrypt as Boolean) as String
            Dim rec as UserRoleRecord = Nothing
            Try
                rec = GetRecord()
            Catch ex As Exception
            End Try
            ' GetRecord failures are swallowed above. This check reports them only when the URL
            ' has "{" placeholders that need record values.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As string, arg as String, bEncrypt as Boolean, includeSession as Boolean) as String
            Dim rec as UserRoleRecord = Nothing
            Try
                rec = GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' includeSession is passed on only when it is False. When True, the default overload
            ' is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End IF
         End Function

        ''' <summary>
        ''' Prefers the in-memory DataSource, then a database read by key, and returns Nothing if
        ''' neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As UserRoleRecord
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Assumes the hosting page derives from BaseApplicationPage. CType throws if it does not.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
     
  
End Class
  
End Namespace
