' Displays one UserRole record as a row inside a role display, with a user id literal and delete
' and edit buttons. The row's key lives in view state as RecordUniqueId: LoadData reads it to
' fetch the record, and DataBind writes it back from the bound record, so later postbacks can
' reload, delete or build the edit link. Control_PreRender runs LoadData then DataBind inside a
' transaction, but only when the page is refreshed or the DataChanged or ResetData flags are set.
' SaveData and Delete set those flags on the row and on the enclosing UserRoleTableControl so that
' both reload. IsNewRecord and CheckSum are carried across postbacks by SaveViewState and
' LoadViewState.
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

  
Namespace Controls.Show_Role

#Region "Section 1: Do not modify this section."
    ''' <summary>
    ''' Base class that represents the records in the UserRole table in the Show_Role control container.
    '''					This class implements e.g. rendering, setting the field control, adjabcet
    '''				  fields and exposes them as properties, held in the ViewState.
    ''' </summary>
    Public Class BaseUserRoleTableControlRow
        Inherits BaseApplicationRecordControl
#End Region

#Region "Section 2: Modifiable"

        ''' <summary>
        ''' Exposes this row's EvaluateFormula as a delegate so data-source code can evaluate
        ''' formulas against this row; AddressOf binds the overload whose signature matches the
        ''' delegate type.
        ''' </summary>
        Public EvaluateFormulaDelegate As DataSource.EvaluateFormulaDelegate = _
     New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        ''' <summary>
        ''' Empty Init hook, kept as an override point.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The client-side confirm returns false when the user declines, which cancels the
            ' postback, so DeleteRowButton_Click never runs on the server in that case.
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

            ' Handlers added with AddHandler last only for the current request, so they are wired
            ' on every Load, which comes before postback events are raised.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
        End Sub

#End Region

#Region "Section 3: Do not modify this section."

#Region "Previous Data"
        ''' <summary>
        ''' Held only in memory and not in view state, so it starts as an empty table on every
        ''' request.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
          Private _PreviousUIData As New Hashtable
#End Region

#Region "Custom Properties"
          ''' <summary>
          ''' Holds the XML form of the bound record's key; view state keeps it across postbacks for
          ''' LoadData, GetRecord and Delete.
          ''' </summary>
          Public Property RecordUniqueId() As String
              Get
                  Return CType(ViewState("BaseUserRoleTableControlRow_Rec"), String)
              End Get
              Set(ByVal value As String)
                  ViewState("BaseUserRoleTableControlRow_Rec") = value
              End Set
          End Property

#End Region

#Region "DataSource"

        ''' <summary>
        ''' Shadows the base property to give it the UserRoleRecord type; the getter's CType fails
        ''' if the base field holds a record of another type.
        ''' </summary>
        Public Shadows Property DataSource() As UserRoleRecord
            Get
                Return CType(Me._DataSource, UserRoleRecord)
            End Get
            Set(ByVal value As UserRoleRecord)
                Me._DataSource = value
            End Set
        End Property

#End Region

#Region "Methods to Load the Data Source"

        '''<summary>
        '''  Reads the data from the record identified by RecordUniqueId and sets the DataSource.
        '''</summary>
        Public Overridable Sub LoadData()
            ' A Nothing, empty or whitespace-only key means there is no stored record, so the row
            ' falls through to a new, unsaved record.
            If Not (Me.RecordUniqueId Is Nothing) AndAlso Not (Me.RecordUniqueId.Trim = "") Then
                ' This page was passed a PK in the Query String
                Me.DataSource = BaseUserRoleTable.GetRecord(Me.RecordUniqueId, True)
                Return

            End If
            ' With a new record, DataBind shows defaults and leaves IsNewRecord True, so Delete
            ' does nothing for this row.
            Me.DataSource = New UserRoleRecord()
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Not computed here; only carried across postbacks by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property
        Dim _checkSum As String
#End Region

#Region "Methods to {Get,Set} Columns in the Data Source"

        '''<summary>
        '''  Binds the record's fields to the controls of the row.
        '''</summary>
        Public Overrides Sub DataBind()
            ' The base binding runs first, then any control values saved to session for this row
            ' are cleared before the fields are filled from the record.
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' With no record, the fields keep their current text and IsNewRecord and
            ' RecordUniqueId stay as they were.
            If Me.DataSource Is Nothing Then
                Return
            End If

            Me.SetUserId0()
            Me.SetUserIDLabel()
            Me.SetDeleteRowButton()
            Me.SetEditRowButton()

            ' Starts as True and becomes False only for a record whose IsCreated is set, which is
            ' also the only case where the key is written back.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                If Me.DataSource.GetID() IsNot Nothing Then
                    ' ToXmlString gives the same format that Delete turns back into a key with
                    ' KeyValue.XmlToKey.
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
                End If
            End If

            Dim isUpdated As Boolean = False

        End Sub

#Region "UserId0"

        ''' <summary>
        ''' Sets the value of the UserId0 field in the UC.
        ''' </summary>
        Public Overridable Sub SetUserId0()
            ' When the record has a UserId0 value and the column is an expandable, non-composite
            ' foreign key with display-as applied, the related record's display text is shown. If
            ' GetDFKA returns Nothing, the record's own Format output is used, and otherwise the
            ' raw value's ToString.
            If Not DataSource Is Nothing AndAlso Me.DataSource.UserId0Specified Then
                Dim userId0Text As String = ""
                'in view control.
                Dim IsExpandableFK As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseUserRoleTable.UserId0)
                If IsExpandableFK AndAlso BaseUserRoleTable.UserId0.IsApplyDisplayAs Then
                    userId0Text = BaseUserRoleTable.GetDFKA(Me.DataSource.UserId0.ToString(),BaseUserRoleTable.UserId0,Nothing)
                    If userId0Text Is Nothing Then
                        userId0Text = Me.DataSource.Format(BaseUserRoleTable.UserId0)
                    End If
                Else
                    userId0Text = Me.DataSource.UserId0.ToString()
                End If
                ' A Literal writes its Text to the page unescaped, so the text is HTML-encoded
                ' here.
                userId0Text = HttpUtility.HtmlEncode(userId0Text)
                Me.UserId0.Text = userId0Text
                
            Else
                ' With no value on the record, the column's default value is shown, formatted by
                ' the column.
                Me.UserId0.Text = BaseUserRoleTable.UserId0.Format(BaseUserRoleTable.UserId0.DefaultValue)
            End If
            ' Blank text becomes a non-breaking space so the cell still renders content; it is set
            ' after encoding so the entity is not escaped.
            If Me.UserId0.Text Is Nothing OrElse Me.UserId0.Text.Trim() = "" Then
                Me.UserId0.Text = "&nbsp;"
            End If

        End Sub

        ''' <summary>
        ''' Empty hook called from DataBind; the label's text is left as declared in markup.
        ''' </summary>
        Public Overridable Sub SetUserIDLabel()
            
        End Sub
#End Region

#End Region

#Region "Methods to Validate the Data"


#End Region
#Region "Methods for Datasource Evaluate Formula"
     
     
        ''' <summary>
        ''' Reuses the caller's evaluator or creates a new one, replaces its variables with the
        ''' caller's, and evaluates against the given record or, when none is given, this row's
        ''' DataSource. A Nothing result becomes "". A non-empty format is applied only when the
        ''' formula does not already contain "Format(". For example, format "N2" with formula
        ''' "Total" passes the result to BaseFormulaUtilsGEN.Format, while the formula
        ''' "Format(Total, 'N2')" is returned through ToString unchanged.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
               e = New FormulaEvaluator(Nothing)
            End If
        
            
            
            Dim result As Object
            
            ' Clearing first stops variables from an earlier evaluation on a reused evaluator from
            ' leaking into this one.
            e.Variables.Clear()
            
            If Not (variables Is Nothing) Then
                Dim variableEn As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
                
                While (variableEn.MoveNext)
                    e.Variables.Add(variableEn.Current.Key, variableEn.Current.Value)
                End While
                
            End If
        
            
            If (dataSourceForEvaluate Is Nothing) Then
               e.DataSource = Me.DataSource
            Else 
                e.DataSource = dataSourceForEvaluate
            End If
            ' Sets this row as the calling control so the formula is evaluated in the row's
            ' context.
            e.CallingControl = Me
            result = e.Evaluate(formula) 
            
            If result Is Nothing Then
                return ""
            End If
            
            If (Not(String.IsNullOrEmpty(format))) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(")  < 0) Then
                Return Data.BaseFormulaUtilsGEN.Format(result, format)
            Else
            
                Return result.ToString()
            End If
            
        End Function

        ''' <summary>
        ''' The shorter overloads all forward to the six-argument version, filling the missing
        ''' arguments with Nothing and passing includeDS as True unless it is given.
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

        ''' <summary>
        ''' Passes no format, so the result always comes back through ToString.
        ''' </summary>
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
     
#End Region

#Region "Postback Registrations"

        ''' <summary>
        ''' Empty hook; Control_PreRender calls it on every request before any rebinding.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

#End Region

#Region "Methods to Save the Data"

        ''' <summary>
        ''' Reloads the stored record, ties it to the parent role, validates and reads UI values,
        ''' then saves only when something changed. The parent RoleRecordControl is searched for by
        ''' ID across the whole page, and its data is loaded if it has none yet. If there is no
        ''' parent control or no parent record, a localized error is thrown, because a row cannot be
        ''' saved without a role.
        ''' </summary>
        Public Overridable Sub SaveData()
        
            Me.LoadData()
            
            Dim parentRecControl As RoleRecordControl = CType(Me.Page.FindControlRecursively("RoleRecordControl"), RoleRecordControl)
            
            If Not IsNothing(parentRecControl) Then
                If IsNothing(parentRecControl.DataSource) Then
                    parentRecControl.LoadData()
                End If
            End If
            
            If IsNothing(parentRecControl) OrElse IsNothing(parentRecControl.DataSource) Then
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            
            ' Copying the role id before GetUIData ties the row to the parent role on every save.
            Me.DataSource.RoleID = parentRecControl.DataSource.RoleID
            
            
            Me.Validate()
        
            Me.GetUIData()
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                
                ' This requires the row to sit inside a UserRoleTableControl; if none is found,
                ' DirectCast yields Nothing and setting the flag throws.
                DirectCast(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
                DirectCast(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            End If
            ' These row flags are set even when nothing was saved, so PreRender still reloads and
            ' rebinds the row.
            Me.DataChanged = True
            Me.ResetData = True


        End Sub

        ''' <summary>
        ''' Only UserId0 is collected.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
            Me.GetUserId0()
            
        End Sub

#Region "GetUIData Routines"
        ''' <summary>
        ''' Empty, because UserId0 is a display-only Literal, so there is no input to read back into
        ''' the record.
        ''' </summary>
        Public Overridable Sub GetUserId0()
      
      
        End Sub

#End Region

        ''' <summary>
        ''' Returns Nothing, which the existing comment says means no filtering.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
        

            
            ' By default null is returned. This results in all the records being displayed. Modify the function to define your own where clause.
            Dim isFiltered As Boolean = False
            Dim isSearched As Boolean = False
  

            Return Nothing
        End Function


    
#End Region

#Region "Methods to Validate the Data"

        ''' <summary>
        ''' Empty hook; SaveData calls it before reading UI values, so checks added here run before
        ''' any save.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

#End Region
    
        ''' <summary>
        ''' A new record has nothing stored, so it returns at once. Otherwise the XML key saved by
        ''' DataBind is parsed, the record is deleted, and the parent table is flagged to reload.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then
                Return
            End If

            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseUserRoleTable.DeleteRecord(pk)
            
            DirectCast(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).DataChanged = True
            DirectCast(MiscUtils.GetParentControlObject(Me, "UserRoleTableControl"), UserRoleTableControl).ResetData = True
            
        End Sub

        ''' <summary>
        ''' Rebinding is skipped when the page already has an error, so a failed action does not
        ''' overwrite the row with stored data. Any exception is shown as a browser alert, and the
        ''' Finally block always ends the transaction.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                    Me.LoadData()
                    Me.DataBind()
            
                End If
            Catch ex As Exception
                ' Shares the alert key with the button handlers.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub
    
        ''' <summary>
        ''' Only defers to the base; there are no row-specific controls to save.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

        
        End Sub

        ''' <summary>
        ''' Only defers to the base; DataBind calls this before binding.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

        
        End Sub

        ''' <summary>
        ''' Restores the values that SaveViewState wrote. Blank or missing entries leave the current
        ''' values, and Boolean.Parse reads back the "True" or "False" text produced by ToString.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim IsNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If IsNewRecord IsNot Nothing AndAlso IsNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(IsNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        ''' <summary>
        ''' The entries are written before the base call so that they are part of the state the base
        ''' serializes; writing them afterwards would lose them.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

#Region "Delete Button Handlers"
        ''' <summary>
        ''' Empty hook called from DataBind.
        ''' </summary>
        Public Overridable Sub SetDeleteRowButton()
            
        End Sub

        ''' <summary>
        ''' On a page refresh the delete is skipped but the transaction is still committed, so
        ''' resubmitting the form does not delete again. On error the transaction is rolled back,
        ''' ErrorOnPage stops the PreRender rebind, and the message is shown as an alert.
        ''' </summary>
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
        
                If Not Me.Page.IsPageRefresh Then
                    
                    Me.Delete()
                
                End If
                
                ' Commit the Transaction
                Page.CommitTransaction(sender)

            Catch ex As Exception
                ' An error has occured so rollback the transaction
                Page.RollBackTransaction(sender)
                Page.ErrorOnPage = True
            
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

      
        End Sub

#End Region

#Region "Edit Button Handlers"
        Public Overridable Sub SetEditRowButton()
            
        End Sub

        ''' <summary>
        ''' Builds the edit link with a {PK} placeholder, carrying over RedirectStyle from the
        ''' current request. Placeholders are filled first by this row's ModifyRedirectUrl and then
        ''' by the page's. Any error cancels the redirect and shows an alert.
        ''' </summary>
        Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            Dim url As String = "../UserRole/Edit-UserRole.aspx?UserRole={PK}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url += "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim nextPage As String = String.Empty
            Try
                DbUtils.StartTransaction
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            If shouldRedirect Then
                ' Set just before redirecting, outside the transaction, so the page keeps its
                ' control values in session for the return trip.
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If

        End Sub
#End Region

#Region "Databound Event Handler"
        
#End Region

#Region "Fields"

        ' Total Pages
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        ''' <summary>
        ''' These backing fields are plain members, not kept in view state, so they reset on every
        ''' request.
        ''' </summary>
        Private _TotalPages As Integer

        ' Page Offset
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        ' Last Page Mode
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

#Region "DeleteRowButton Button"
        Public ReadOnly Property DeleteRowButton() As ImageButton
            Get
                ' Each access searches this row's control tree by ID with no caching. A control
                ' that is found but has another type makes CType throw.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), ImageButton)
            End Get
        End Property
#End Region

#Region "EditRowButton Button"
        Public ReadOnly Property EditRowButton() As ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), ImageButton)
            End Get
        End Property
#End Region

#Region "UserId0 Field"
        Public ReadOnly Property UserId0() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
#End Region

#Region "UserIDLabel Control"
        Public ReadOnly Property UserIDLabel() As Global.System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), Global.System.Web.UI.WebControls.Literal)
            End Get
        End Property
#End Region

#Region "EditLink Control"
    
#End Region

#Region "DeleteLink Control"
    
#End Region

#End Region
        
        ''' <summary>
        ''' Fills URL placeholders through the page, passing this row as the context that supplies
        ''' record values.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean ) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' Errors from GetRecord are swallowed. A URL with no "{" passes on with a Nothing record,
        ''' but one with placeholders and no record throws a localized error. For example,
        ''' "../UserRole/Edit-UserRole.aspx?UserRole={PK}" with no record throws here, and
        ''' EditRowButton_Click catches it and cancels the redirect.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As UserRoleRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String,  ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As UserRoleRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When session values are excluded, False is passed to the five-argument overload;
            ' otherwise the four-argument one is used.
            If includeSession Then
            Return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt) 
            Else
            return EvaluateExpressions(url, arg, CType(rec, IRecord), bEncrypt, False) 
            End If
        End Function

        ''' <summary>
        ''' Prefers the record already loaded; otherwise it fetches by key, or returns Nothing.
        ''' Unlike LoadData, an empty but non-Nothing key is still looked up.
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
        ''' Retypes the host page as BaseApplicationPage; CType throws if the row is placed on any
        ''' other kind of page.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page,BaseApplicationPage)
            End Get
        End Property

#End Region

    
    End Class

#Region "Section 4: Do not modify this section."

#End Region

End Namespace
