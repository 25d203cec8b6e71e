' Builds one clickable row of a quick-selector table for position records, and links the row to
' the page's "QSSelection" quick selector. LoadData fetches the record by the id stored in
' ViewState, or creates a blank one. DataBind sets the row's text from a formula and attaches
' client script to its HTML rows. Encrypted URL parameters decide which column values that script
' passes. PreRender reloads and rebinds inside a transaction when the page is refreshed or the row
' is flagged as changed. SaveData and Delete flag the parent SelectorTableControl so it rebinds
' too.
#Region "Imports statements"

Imports System.Data.SqlClient
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Positions_QuickSelector

#Region "Row Class"

Public Class BaseSelectorTableControlRow
        Inherits BaseApplicationRecordControl

  
#Region "Declarations"

        ''' <summary>
        ''' Exposes this row's EvaluateFormula as the delegate type BaseClasses.Data.DataSource
        ''' expects; AddressOf binds the overload whose signature matches that delegate.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
#End Region

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        
          ' To customize, override this method in "BaseSelectorTableControlRow.vb"
          ' by including the following line of code:
          ' MyBase.Control_Init(sender, e)
        
      End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

          ' To customize, override this method in "BaseSelectorTableControlRow.vb"
          ' by including the following line of code:
          ' MyBase.Control_Load(sender, e)
        
        End Sub


#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' A non-blank RecordUniqueId reloads the stored record; otherwise a new, unsaved
        ''' PositionsRecord becomes the data source.
        ''' </summary>
        Overridable Sub LoadData() 
            
          ' An id made only of whitespace counts as missing.
          If Not Me.RecordUniqueId Is Nothing AndAlso Not Me.RecordUniqueId.Trim = "" Then
            Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
            Return
          End If
            
            Me.DataSource = New PositionsRecord()
          
        End Sub





        ''' <summary>
        ''' The base bind runs and session-saved control values are cleared before the null check,
        ''' so they are cleared even when there is nothing to bind.
        ''' </summary>
        Public Overrides Sub DataBind()
            
          MyBase.DataBind()
          
          Me.ClearControlsFromSession()
          If DataSource Is Nothing Then
            Return
          End If

          SetQuickSelectorItem()
          ' The row stays new unless the record is already created; a created record's key is
          ' written back to RecordUniqueId in XML form, which LoadData and Delete later read.
          Me.IsNewRecord = True
          If Me.DataSource.IsCreated Then
            IsNewRecord = False
            If DataSource.GetID() IsNot Nothing
                RecordUniqueId = DataSource.GetID().ToXmlString()
            End If
          End If


          Dim selected as Boolean = False

        ' Customize by adding code before the call or after the call

          RegisterRowForSelection()

        End Sub
        
        ''' <summary>
        ''' The display text comes from a formula evaluated with this row as the calling control and
        ''' its DataSource as the record.
        ''' </summary>
        Overridable Sub SetQuickSelectorItem()
          QuickSelectorItem.Text = EvaluateFormula( _
            "SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
        End Sub
        
        ''' <summary>
        ''' Reads the selection settings from decrypted URL parameters and gives every direct
        ''' HtmlTableRow child an onclick that sends this record's values to the QSSelection
        ''' control.
        ''' </summary>
        Overridable Sub RegisterRowForSelection()
        Dim DisplayField As String = ""
        Dim DisplayFormula As String = ""
        Dim ValueField As String = ""
        Dim DependentFieldToKeep As String = ""
        Dim MultiSelectMode As Boolean = False 

        ' Each parameter is decrypted only when it is present in the raw request; absent ones keep
        ' their empty defaults.
        If Not String.IsNullOrEmpty(Page.Request("Target")) Then
          DisplayField = Page.GetDecryptedURLParameter("Target")
        End If

        If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
          ValueField = Page.GetDecryptedURLParameter("IndexField")
        End If

        If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
          DisplayFormula = Page.GetDecryptedURLParameter("Formula")
        End If

        If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
          DependentFieldToKeep = Page.GetDecryptedURLParameter("DFKA")
        End If

        If Not String.IsNullOrEmpty(Page.Request("Mode")) Then
          ' Multi-select is on only when Mode decrypts to exactly "FieldFilterMultiSelection".
          MultiSelectMode = (Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection")
        End If

      
      ' Without both Target and IndexField, no onclick script is attached to any row.
      If DisplayField = "" Then
        Return
      End If
      
      If ValueField = "" Then
        Return
      End If

      ' The IndexField name may be any name the column list accepts, and that column's value is
      ' what gets sent as the display value.
      Dim ValueFieldCol As BaseClasses.Data.BaseColumn = DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(ValueField)

      Dim displayValue As String = DataSource.GetValue(ValueFieldCol).ToString()
      Dim indexValue As String = ""
      ' The index value comes from the decrypted formula (with the record passed under its table
      ' code name), else from the DFKA column, else it repeats the display value. Example: no
      ' Formula, no DFKA, and an IndexField value of "12" send "12" for both.
      If DisplayFormula <> "" Then
        Dim variables As New Generic.Dictionary(Of String, Object)()
        variables.Add(DataSource.TableAccess.TableDefinition.TableCodeName, DataSource)
        indexValue = EvaluateFormula(DisplayFormula, DataSource, "", variables )
      Else
        If DependentFieldToKeep <> "" Then
          Dim dependentFieldToKeepCol As BaseClasses.Data.BaseColumn = _
            DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(DependentFieldToKeep)
          indexValue = DataSource.GetValue(dependentFieldToKeepCol).ToString()
        Else
          indexValue = displayValue
        End If
      End If

      If displayValue Is Nothing Then
        displayValue = ""
      End If

      ' An index value of Nothing falls back to the display value.
      If indexValue Is Nothing Then
        indexValue = displayValue
      End If

      ' The selector is looked up across the whole page by the id "QSSelection".
      Dim quickSelector As BaseClasses.Web.UI.WebControls.QuickSelector = Page.FindControlRecursively("QSSelection")

      Dim isPreSelected as Boolean = false 

      Dim itemCollection As System.Web.UI.WebControls.ListItemCollection = quickSelector.Items

      ' ListItem equality compares both text and value, so a row counts as pre-selected only when
      ' an item has text equal to indexValue and value equal to displayValue.
      If itemCollection.Contains(New System.Web.UI.WebControls.ListItem(indexValue, displayValue)) Then
        isPreSelected = true
      End If

      ' The exact-type test skips controls derived from HtmlTableRow and anything nested below
      ' direct children.
      For Each ctrl As System.Web.UI.Control In Me.Controls
        If ctrl.GetType() Is GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
          Dim tRow As System.Web.UI.HtmlControls.HtmlTableRow = ctrl

          ' Backslashes are escaped first so later escapes are not doubled. Quotes become \' so
          ' each value stays one JavaScript string. Line breaks become \r/\n in the display value
          ' but spaces in the index value. Example: O'Neil is sent as O\'Neil. The last argument
          ' is always an empty string.
          tRow.Attributes("onclick") = _
            "selectorMultiSelectRowClick(this, '" & quickSelector.ClientID & "', '" & displayValue.Replace("\","\\").Replace(vbCr,"\r").Replace(vbLf,"\n").Replace("'","\'") & "', '" & indexValue.Replace("\","\\").Replace(vbCr," ").Replace(vbLf," ").Replace("'","\'") & "', '" & "" & "');"
            ' In single-select mode, clicking a row also commits the choice at once.
            If MultiSelectMode = False then
               tRow.Attributes("onclick") += "CommitSelection();"
            End if
            If (isPreSelected)
                 ' Rows already in the selector are marked with the QStrSelected CSS class.
                 tRow.Attributes("class") = "QStrSelected"
            End If
        End If
      Next

        End Sub
        ''' <summary>
        ''' Every overload below ends here. A passed evaluator is reused, but its variables are
        ''' cleared first so entries from an earlier call cannot leak in. A missing record falls
        ''' back to this row's DataSource, and a Nothing result becomes "".
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As Generic.IDictionary(Of String, Object), _
            ByVal includeDS As Boolean,  ByVal e As FormulaEvaluator) As String

            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            
            e.Variables.Clear()
            If (Not variables Is Nothing) Then
                Dim variable As KeyValuePair(Of String, Object)
                For Each variable In variables
                    e.Variables.Add(variable.Key, variable.Value)
                Next variable
            End If

            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim evaluateValue As Object = e.Evaluate(formula)

            If evaluateValue Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                ' The format is applied only when the formula does not already call Format(. For
                ' example, "Salary" with format "C" is formatted, while "Format(Salary, 'C')" is
                ' returned as-is.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(evaluateValue, format)
                End If
            End If

            Return evaluateValue.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads fill gaps with defaults: Nothing for the record (meaning this
        ''' row's DataSource), format and variables, and True for includeDS.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As Generic.IDictionary(Of String, Object), _
            ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As Generic.IDictionary(Of String, Object)) As String
            Dim includeDS As Boolean = True
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Dim includeDS As Boolean = True
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Dim format As String = Nothing 
            Dim includeDS As Boolean = True
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, e)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Dim format As String = Nothing 
            Dim includeDS As Boolean = True
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, _
            ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        ''' <summary>
        ''' This is the form SetQuickSelectorItem calls.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function


        Overridable Sub RegisterPostback()
         ' Setup any javascript for the input controls in the row to detect changes and call the
         ' RowDataChanged() function. 
        
        End Sub

        ''' <summary>
        ''' Reloads the record, then runs the Validate and GetUIData hooks, which are empty here.
        ''' Save and the parent's flags happen only when a value changed. The row's own flags are
        ''' set either way, so PreRender rebinds it.
        ''' </summary>
        Overridable Sub SaveData() 
            LoadData()
            
                ' Validate the data before saving
                Validate()        
                GetUIData()
                
            If DataSource.IsAnyValueChanged Then
              
                DataSource.Save()
                ' The parent table is found by the control id "SelectorTableControl" and cast, so
                ' its next render reloads its rows.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
              
          
            End If

            DataChanged = True
            ResetData = True

        End Sub

        Overridable Sub GetUIData()

        End Sub

        Overridable Function CreateWhereClause() As WhereClause
            Dim hasSearchCriteria As Boolean = False
            
            Return Nothing
        End Function

        Overridable Sub Validate()
            
        End Sub

        ''' <summary>
        ''' A record never saved has nothing to delete. Otherwise the key is rebuilt from the XML id
        ''' that DataBind stored, and the parent is flagged to refresh.
        ''' </summary>
        Overridable Sub Delete() 
            If Me.IsNewRecord Then
              ' This record does not exist in the database.
              Return
            End If
          
            Dim pkVal As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            BasePositionsTable.DeleteRecord(pkVal)
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Reloading happens only with no page error and a refresh, change or reset flag. Any
        ''' exception becomes a client alert instead of propagating, and the Finally block always
        ''' ends the transaction.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
          Try 
            DbUtils.StartTransaction
            RegisterPostback()
        
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then 
              Me.LoadData()
              Me.DataBind()
            End If

          
          Catch ex As Exception
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction
          End Try
        
        End Sub

#End Region

#Region "State Management"

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub

        ''' <summary>
        ''' Values are restored only when a non-blank string was stored. Boolean.Parse reads the
        ''' "True"/"False" text that SaveViewState writes.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
       
          Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
          If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
          End If
        
          Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
          If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
          End If
        
        End Sub
  
        ''' <summary>
        ''' Both values are written before the base call so they go into the state it returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object 
        
          Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
          Me.ViewState("CheckSum") = Me.CheckSum
        
          Return MyBase.SaveViewState()
        End Function

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as an empty table rather than Nothing.
        ''' </summary>
        Private _PreviousUIData As Hashtable = New Hashtable()
    
        ''' <summary>
        ''' Kept in ViewState so the record's key survives postbacks; LoadData, Delete and GetRecord
        ''' all depend on it.
        ''' </summary>
        Public Property RecordUniqueId() As String
                     Get
                       Return CType(Me.ViewState("BaseSelectorTableControlRow_Rec"), String)
                     End Get
                     Set (ByVal value As String)
                       Me.ViewState("BaseSelectorTableControlRow_Rec") = value
                     End Set
        End Property

        
#End Region

#Region "Properties"
		
		
		
        ''' <summary>
        ''' Shadows the base DataSource with a PositionsRecord-typed view of the same base field.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.PositionsRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.PositionsRecord)
            End Get
            Set(Value As JobApplicationSystem.Business.PositionsRecord)
                Me._DataSource = Value
            End Set
        End Property
        
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(Value As String)
                Me._checkSum = Value
            End Set
        End Property

        Private _checkSum As String

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set (value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set (value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        Private _PageIndex As Integer

        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set (value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean

        ''' <summary>
        ''' Searched anew on every access; returns Nothing when no "QuickSelectorItem" control
        ''' exists in the row.
        ''' </summary>
        Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    

#End Region

#Region "Helper Properties"
    
        ''' <summary>
        ''' Typed access to the page's URL-decryption, resource and expression helpers.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
#End Region

#Region "Generate URL"

        Public Overrides Function ModifyRedirectUrl( url As String,  arg As String,  bEncrypt As Boolean) As String
          Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl( url As String,  arg As String,  bEncrypt As Boolean, includeSession As Boolean) As String
          Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        ''' <summary>
        ''' Errors from GetRecord are swallowed. A URL with no "{" is still evaluated with a Nothing
        ''' record; a URL with "{" and no record throws the resource error.
        ''' </summary>
        Public Overrides Function EvaluateExpressions( url As String,  arg As String,  bEncrypt As Boolean) As String
          Dim rec As PositionsRecord = Nothing
          Try
            rec = Me.GetRecord()
          Catch
          Finally
          End Try

          ' Check if this control must have a record.  In some cases (like if this
          ' popup is invoked from a menu) a record will not be available.
          If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
          End If
          
          Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
      
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
          Dim rec As PositionsRecord = Nothing
          Try
            rec = Me.GetRecord()
          Catch
          Finally
          End Try

          ' Check if this control must have a record.  In some cases (like if this
          ' popup is invoked from a menu) a record will not be available.
          If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
          End If

          ' Without session values, the call goes to the overload that takes an explicit False.
          If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
          End If
          Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End Function
        
        ''' <summary>
        ''' Checks the bound DataSource first, then fetches by RecordUniqueId, and throws only when
        ''' neither is available.
        ''' </summary>
        Public Overridable Function GetRecord() As PositionsRecord
          
          If Not Me.DataSource Is Nothing Then
    
            Return Me.DataSource
          End If

          If Not Me.RecordUniqueId Is Nothing Then
            Return BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
          End If
          
          Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function        
     

#End Region

End Class

#End Region

End Namespace
