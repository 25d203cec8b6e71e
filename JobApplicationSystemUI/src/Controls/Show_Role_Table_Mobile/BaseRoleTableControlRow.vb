' Shows one role record as a row of a mobile role table: its name in a label and a button that
' opens the role's own page. LoadData fetches the record by the key kept in view state, and
' DataBind writes the name into the label and refreshes that key. Control_PreRender reloads and
' rebinds inside a transaction when the page is refreshed or a DataChanged or ResetData flag is
' set. SaveData and Delete set those flags on the parent RoleTableControl so the table rebinds
' too. IsNewRecord and CheckSum are written to view state and read back between postbacks.
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

Namespace Controls.Show_Role_Table_Mobile

Public class BaseRoleTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Bound to whichever EvaluateFormula overload matches the delegate's signature, so
        ''' data-source code holding this delegate evaluates formulas through this row.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
    
        #Region "Instance Data Members"

        ''' <summary>
        ''' Starts as an empty table, so PreviousUIData returns an empty Hashtable rather than
        ''' Nothing before any assignment.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()    

        
        Public Overridable Property PreviousUIData() As Hashtable 
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        
        Private _checkSum As String

        ''' <summary>
        ''' The backing field alone does not survive a postback; SaveViewState and LoadViewState
        ''' copy the value through ViewState("CheckSum").
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
    
        ''' <summary>
        ''' Kept in ViewState so it survives postbacks. DataBind fills it with the XML form of the
        ''' record key, LoadData and GetRecord refetch by it, and Delete parses it back into a
        ''' KeyValue.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseRoleTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseRoleTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property to give it the RoleRecord type. The CType raises
        ''' InvalidCastException if _DataSource holds a record of another type.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.RoleRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.RoleRecord)
            End Get
            Set(ByVal value As JobApplicationSystem.Business.RoleRecord)
                Me._DataSource = value
            End Set
        End Property

        Private _TotalPages As Integer
        ''' <summary>
        ''' These paging values are plain fields, not view state, so they start at their defaults on
        ''' every request.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(value As Integer)
                Me._TotalPages = value
            End Set
        End Property

        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(value As Integer)
                Me._PageIndex = value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property

#End Region  
  
#Region "Search Methods"


#End Region

#Region "Control Methods"

		Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' A handler added in code lasts only for the current request, so it is attached again
            ' on each Load. Postback click events are raised after Load, so they still reach the
            ' handler.
            AddHandler Me.ViewRowButton.Click, AddressOf Me.ViewRowButton_Click
        End Sub


        ''' <summary>
        ''' An id that is Nothing, empty or whitespace counts as absent and gives a fresh
        ''' RoleRecord. Otherwise the stored record is fetched by that id.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load data from the database.

            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Me.DataSource = BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
                ' Returning here keeps the fetched record from being replaced by the new, empty
                ' one below.
                Return
            End If

            ' Load the data from the database into the Data Source.
            Me.DataSource = New RoleRecord()
        End Sub ' LoadData      


        ''' <summary>
        ''' Binds in a fixed order: base bind, session cleanup, the field setters, then the
        ''' new-record state. If DataSource is Nothing it returns early, and IsNewRecord and
        ''' RecordUniqueId keep their earlier values.
        ''' </summary>
        Public Overrides Sub DataBind()

            Call MyBase.DataBind()

            ' ===========================================
            ' Clear session data which is no longer needed.
            ' ===========================================
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' ===========================================
            ' Set the values of the record controls
            ' ===========================================

            ' Separate methods are called for setting field values and formatting the UI
            ' so that subclassed code may alter data loading but still use UI formatting.

            Me.SetRoleName()
            Me.SetViewRowButton() 
      
            ' The row counts as new unless the record reports IsCreated.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
            
                ' If the key is Nothing, the previous RecordUniqueId is kept. Otherwise it is
                ' replaced, so later LoadData, GetRecord and Delete calls use the current key.
                If Not Me.DataSource.GetID Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If

            End If

        End Sub ' DataBind

        ''' <summary>
        ''' A specified name is formatted, encoded and given break tags. An unspecified one shows
        ''' the column's formatted default value, which skips both of those steps.
        ''' </summary>
        Public Overridable Sub SetRoleName()
            If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.RoleNameSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseRoleTable.RoleName)
                ' Encoding comes before the wrapping step, so raw < and > in the name become &lt;
                ' and &gt;. The test below therefore passes for any encoded value, and the regex
                ' treats those entities as single units.
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
			    ' HtmlEncode returns Nothing for a Nothing input, and this check keeps the IndexOf
			    ' calls below from running on it.
			    If Not IsNothing(formattedValue) Then
                    ' Insert a <wbr/> tag after every 10th non-html character to allow text wrapping.
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Appends <wbr/> after each run of 11 characters containing no whitespace,
                        ' &, < or >. Entities such as &amp; and any tags or comments are matched
                        ' whole, so the break is never placed inside them. For example,
                        ' "ABCDEFGHIJKLMNO" becomes "ABCDEFGHIJK<wbr/>LMNO".
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                ' Label renders Text as-is, so the entities and <wbr/> tags reach the browser as
                ' markup, not literal text.
                Me.RoleName.Text = formattedValue
            Else
                Me.RoleName.Text = BaseRoleTable.RoleName.Format(BaseRoleTable.RoleName.DefaultValue)
            End If
            ' Nothing, empty or whitespace text, such as a blank name, becomes a non-breaking
            ' space entity, so the label always outputs content.
            If Me.RoleName.Text Is Nothing OrElse Me.RoleName.Text.Trim = "" Then
                Me.RoleName.Text = "&nbsp;"
            End If

        End Sub
        
        ''' <summary>
        ''' Every other overload ends up here. A caller-supplied evaluator is reused and a missing
        ''' one is created. Its variables are replaced by the given ones, and its data source is the
        ''' given record or, failing that, this row's DataSource.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean, _
            ByVal e As FormulaEvaluator) As String
            Dim evaluateResult As Object
            
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
          
            ' Clearing first stops variables from an earlier call on a reused evaluator from
            ' leaking into this one.
            e.Variables.Clear()
            If Not variables Is Nothing Then
                For Each var As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(var.Key, var.Value)
                Next
            End If

            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me
            evaluateResult = e.Evaluate(formula)
            ' A Nothing result becomes an empty string, so callers never get Nothing back.
            If evaluateResult Is Nothing Then
                Return ""
            End If
            ' A format is applied only when the formula does not already call Format(. For
            ' example, formula "Format(x, ...)" with format "C" returns the evaluator's own string
            ' unchanged. A non-Format formula with "C" goes through BaseFormulaUtilsGEN.Format.
            If Not String.IsNullOrEmpty(format) Then
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(evaluateResult, format)
                End If
            End If
            Return evaluateResult.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads all forward to the six-argument version. Omitted format and
        ''' variables become Nothing, includeDS defaults to True, and the evaluator is Nothing, so
        ''' each call builds a new one.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String, _
            ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
            ByVal variables As IDictionary(Of String, Object), _
            ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function   
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String, _
             ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
        ''' <summary>
        ''' Called at the start of every Control_PreRender pass and does nothing here.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        
        End Sub   
		
        ''' <summary>
        ''' The original record is loaded first, so GetUIData writes onto the stored values.
        ''' IsAnyValueChanged then compares against them, and an unchanged record is not saved.
        ''' </summary>
        Public Overridable Sub SaveData()
            ' Save the data to the database

            ' Call LoadData to get the original record from the database.
            Me.LoadData()

            ' Call GetUIData to get values from the UI.
            Me.Validate()
            ' GetRoleName is empty here, so unless it is overridden no UI value reaches
            ' DataSource, and IsAnyValueChanged decides whether Save runs.
            Me.GetUIData()
            
            ' If any data has changed, save the data to the database.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' Set a flag so outer data grid will reload.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "RoleTableControl"),RoleTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "RoleTableControl"),RoleTableControl).ResetData = True

            End If
           
            ' These flags are set even when nothing was saved, so the next Control_PreRender
            ' reloads and rebinds this row.
            Me.DataChanged = True
            Me.ResetData = True

        End Sub

        Public Overridable Sub GetUIData()
          
            Me.GetRoleName()
        End Sub


        Public Overridable Sub GetRoleName()
        End Sub
        
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' Create a where clause for the primary key of this Record.

            Return Nothing
        End Function
        
        Public Overridable Sub Validate()
            ' Must be overridden in the control subclass
		End Sub

        ''' <summary>
        ''' A new record has no stored row to remove, so Delete returns at once. Only the parent's
        ''' flags are set afterwards, not this row's own.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord Then
                Return
            End If

            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseRoleTable.DeleteRecord(pk)

            ' Set a flag so outer data grid will reload.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "RoleTableControl"),RoleTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "RoleTableControl"),RoleTableControl).ResetData = True

        End Sub

        ''' <summary>
        ''' The reload runs inside a transaction that Finally always ends. Any exception from
        ''' loading or binding is shown as a script alert with its message instead of propagating.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' When the page already has an error, the reload is skipped, so the controls are
                ' not refreshed from the database after a failed action.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    ' Re-load the data from the database and update the controls.
                    ' If a Save, Delete or other Button Click events occur, then
                    ' these events are handled before the Page Load event, and the child 
                    ' controls are loaded with the most recent data.
                    ' The DataChanged and ResetData properties are used to detect if a 
                    ' the LoadData needs to be called again to update the values of the controls.

                    Me.LoadData()
                    Me.DataBind()
                End IF
            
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

            ' Missing or blank entries leave the current values. Boolean.Parse reads back the
            ' "True" or "False" text that SaveViewState writes.
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If  Not isNewRecord Is Nothing AndAlso isNewRecord.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If  Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
          
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Both entries are written before the base call because that call serialises
            ' ViewState. Entries written afterwards would not be saved.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            
            
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetViewRowButton() 
        End Sub

        Public Overridable Sub ViewRowButton_Click(sender As Object, args As System.Web.UI.ImageClickEventArgs)
            ' The braced token needs a current record. EvaluateExpressions throws when no record
            ' is found and the URL contains "{".
            Dim url As String = "../Role/Show-Role-Mobile.aspx?Role={PK}"
            ' In Visual Basic, Nothing compares equal to "", so an absent and an empty
            ' RedirectStyle both skip the append.
            If Me.Page.Request("RedirectStyle") <> "" Then
                url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim errorMessage As String = ""
    
            Try
                BaseClasses.Utils.DbUtils.StartTransaction
          
                ' The URL is evaluated twice: first through this row's ModifyRedirectUrl, then
                ' through the page's, both with bEncrypt True.
                url = Me.ModifyRedirectUrl(url, "",True)
                url = Me.Page.ModifyRedirectUrl(url, "",True)
                
    
            Catch ex As Exception
                ' Any failure rolls back, marks the page as in error and cancels the redirect. The
                ' user sees the message as an alert instead.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
    
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                BaseClasses.Utils.DbUtils.EndTransaction
            End Try
            
            ' The redirect sits outside the Try, so the exception Response.Redirect raises to end
            ' the response is not caught as an error.
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub
      
#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' Each helper property searches the control tree by ID on every access; nothing is cached.
        ''' CType raises InvalidCastException if the found control has another type.
        ''' </summary>
        Public Shadows ReadOnly Property RoleName() As System.Web.UI.WebControls.Label
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleName"), System.Web.UI.WebControls.Label)
            End Get
        End Property

        Public Shadows ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property

        Public Shadows ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Hands the URL to the page's expression evaluation and passes this row along with it.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Only when includeSession is False does evaluation stay in this row, with the flag passed
        ''' on. Otherwise it takes the same page path as the three-argument overload.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
            If Not includeSession Then
                Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
            End If
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        ''' <summary>
        ''' Failures from GetRecord are swallowed. A missing record matters only if the URL has a
        ''' "{": "../Role/x.aspx" is evaluated with no record, while "...?Role={PK}" throws the
        ''' localized error.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim currentRecord As RoleRecord = Nothing
            Try
                currentRecord = Me.GetRecord()
            Catch ex As Exception
            End Try
            If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, CType(currentRecord, IRecord), bEncrypt)
        End Function
        ''' <summary>
        ''' Same record check as the overload above. It differs only when includeSession is False,
        ''' which routes to the five-argument base overload.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim currentRecord As RoleRecord = Nothing
            Try
                currentRecord = Me.GetRecord()
            Catch ex As Exception
            End Try
            If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            If includeSession Then
                Return EvaluateExpressions(url, arg, CType(currentRecord, IRecord), bEncrypt)
            Else 
                Return EvaluateExpressions(url, arg, CType(currentRecord, IRecord), bEncrypt, includeSession)
            End If     
        End Function


        ''' <summary>
        ''' The in-memory DataSource comes first, then a fetch by id. Unlike LoadData, only a
        ''' Nothing id is treated as absent here, so an empty id is still passed to the fetch.
        ''' </summary>
        Public Overridable Function GetRecord() As JobApplicationSystem.Business.RoleRecord
            ' Get the record id from the RecordID field.  If it is not present, then throw an Exception.

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseRoleTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function

        ''' <summary>
        ''' Shadows Page to type it as BaseApplicationPage. Hosting the row on another page type
        ''' makes every access raise InvalidCastException.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property


#End Region

End Class  ' End of BaseRoleTableControlRow
         
End Namespace
