' Renders one row of a quick-selector table over application records and wires it so that clicking
' the row sends the record's key and display text to the page's QSSelection quick selector. During
' PreRender, and inside a database transaction, the row reloads its record with LoadData and
' rebinds with DataBind whenever the page was refreshed or a flag says the data changed. DataBind
' sets the row's display text through EvaluateFormula and then calls RegisterRowForSelection,
' which builds the client onclick script from encrypted URL parameters. The record's identity is
' kept in view state as an XML key string (RecordUniqueId), which LoadData, GetRecord and Delete
' all read back. Every EvaluateFormula overload forwards to the six-argument version.
#Region "Imports statements"

Option Strict On

Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports System.Collections.Generic

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

imports System.Data.SqlClient

Imports BaseClasses.Web.UI.WebControls


#End Region

  
Namespace Controls.Applications_QuickSelector

#Region "Section 1: Do not modify this section."

Public Class BaseSelectorTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

#Region "Event Handlers"

        ''' <summary>
        ''' Delegate bound to the EvaluateFormula overload whose signature matches the data-source
        ''' delegate type, so formula evaluation can be handed out with this row as context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

		' Do not add any code in this event handler.  It is reserved for use by the Control Wizard
		Protected Overridable Sub Control_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
		End Sub
		
		Protected Overridable Sub Control_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		End Sub

#End Region

#Region "DataSource Access"

		''' <summary>
		''' A missing or blank id gives a new, unsaved ApplicationsRecord; otherwise the record is
		''' fetched from the table by its XML key string.
		''' </summary>
		Public Overridable Sub LoadData()
			If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "" Then
				DataSource = BaseApplicationsTable.GetRecord(RecordUniqueId, True)
			Else
				DataSource = New ApplicationsRecord()
			End If
		End Sub

		Public Overrides Sub DataBind()
			' The DataBind method binds the user interface controls to
			' the values from the database record (DataSource).
			'  call the base class to bind columns data		
			MyBase.DataBind()

			' Session-held control values are cleared right after the base binding, before any of
			' this row's own values are set.
			Me.ClearControlsFromSession()

			' Make sure that the DataSource is initialized.
			If Me.DataSource Is Nothing Then
				' Returning here also skips RegisterRowForSelection, so a row without a record
				' gets no onclick script.
				Return
			End If

			' UI binding is done here. Here you bind the database values into the UI controls
			Me.SetQuickSelectorItem()

			' Setting Grid's NewRow, HiddenFields and other navigation control's values
			Me.IsNewRecord = True

			' Only a record that already exists in the database counts as not new, and its key is
			' written back so that later postbacks, Delete and GetRecord reach the same record.
			If Me.DataSource.IsCreated Then
				Me.IsNewRecord = False
				If Me.DataSource.GetID() IsNot Nothing Then
					Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
				End If
			End If

            Dim changedcolumn As Boolean = False


			' Runs last, after the display text is set, because it needs the loaded DataSource to
			' read the key and filter values.
			Me.RegisterRowForSelection()

        End Sub
		
		Public Overridable Sub SetQuickSelectorItem()
			' The single-argument overload evaluates this formula against the row's own DataSource
			' and returns "" when the result is Nothing.
			Me.QuickSelectorItem.Text = EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
		End Sub
		
		Public Overridable Sub RegisterRowForSelection()
			Dim target As String = ""
			Dim indexField As String = ""
			Dim formula As String = ""
			Dim dfka As String = ""
			Dim multi As Boolean = False
			' Each raw request value is checked before it is decrypted, so a missing parameter
			' leaves its default ("" or False).
			If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
				target = Me.Page.GetDecryptedURLParameter("Target")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
				'Decrypt the index field name, which is actually just the name of a dependency column.
				indexField = Me.Page.GetDecryptedURLParameter("IndexField")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
				'Decrypt the formula specs, which would be used to compute the alternative filter text.
				formula = Me.Page.GetDecryptedURLParameter("Formula")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
				'Decrypt the column name for the DFKA that should be used for the filter text.
				dfka = Me.Page.GetDecryptedURLParameter("DFKA")
			End If
			If Not String.IsNullOrEmpty(Me.Page.Request("Mode")) Then
				' Multi-selection is on only when the decrypted Mode is exactly
				' "FieldFilterMultiSelection"; any other mode commits on click.
				multi = Me.Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection"
			End If

			' Without both a target and an index field, no click script is attached and the row
			' cannot be selected.
			If target = "" Then
				Exit Sub
			End If

			If indexField = "" Then
				Exit Sub
			End If

			' The index field name is resolved with GetByAnyName, so the URL may give the column
			' under any name the table definition accepts.
			Dim indexColumn As Global.BaseClasses.Data.BaseColumn = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)
			Dim indexValue As String = Me.DataSource.GetValue(indexColumn).ToString()

			' Evaluate the filter text formula, if there is one specified, else use indexValue.
			Dim filterText As String = ""
			' The display text is chosen in this order: formula first, then the DFKA column, then
			' the raw index value. For example, with no formula and DFKA set to a name column, the
			' name column's value is shown while indexValue still carries the key.
			If formula <> "" Then
				Dim variables As New Dictionary(Of String, Object)
				' The record is exposed to the formula under the table's code name, so the formula
				' can refer to the record by that name.
				variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
				filterText = EvaluateFormula(formula, Me.DataSource, "", variables)
			ElseIf dfka <> "" Then
				Dim dfkaColumn As BaseClasses.Data.BaseColumn = Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(dfka)
				filterText = Me.DataSource.GetValue(dfkaColumn).ToString()
			Else
				filterText = indexValue
			End If	

			If indexValue Is Nothing Then
				indexValue = ""
			End If
			' A formula that yields Nothing falls back to the key value, so the client never
			' receives a null text.
			If filterText Is Nothing Then
				filterText = indexValue
			End If
			Dim qs As BaseClasses.Web.UI.WebControls.QuickSelector = CType(Page.FindControlRecursively("QSSelection"), BaseClasses.Web.UI.WebControls.QuickSelector)
			Dim selected As Boolean = False
			Dim items As System.Web.UI.WebControls.ListItemCollection = qs.Items
			' ListItem equality compares both text and value, so a row is marked selected only
			' when the same key and the same display text are already in the selector.
			If items.Contains(New System.Web.UI.WebControls.ListItem(filterText, indexValue)) Then
				selected = True
			End If
			' This code is specific to the selector pattern.
			For Each ctl As System.Web.UI.Control In Me.Controls
				' An exact type comparison is used, so only plain HtmlTableRow children receive
				' the script; subclasses do not.
				If ctl.[GetType]() Is GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
					Dim row As System.Web.UI.HtmlControls.HtmlTableRow = DirectCast(ctl, System.Web.UI.HtmlControls.HtmlTableRow)
					' Backslashes are escaped first so that the escapes added afterwards are not
					' doubled. The key keeps line breaks as \r and \n, while the display text
					' turns them into spaces; for example O'Brien becomes O\'Brien inside the
					' quoted JavaScript argument.
					row.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" & (qs).ClientID & "', '" & indexValue.Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("'", "\'") _
						& "', '" & filterText.Replace("\", "\\").Replace(vbCr, " ").Replace(vbLf, " ").Replace("'", "\'") & "', '');"
					If Not multi Then
						' In single-selection mode the click also commits straight away, so one
						' click both picks and closes.
						row.Attributes("onclick") &= "CommitSelection();"
					End If
					If selected Then
						' Rows already present in the selector are highlighted when the page is
						' rendered.
						row.Attributes("class") = "QStrSelected"
					End If
				End If
			Next ctl
		End Sub
		
		''' <summary>
		''' Core evaluator that every other overload calls. A new FormulaEvaluator is made when none
		''' is passed in, and a passed-in evaluator has its variables cleared so that values from
		''' earlier calls do not leak in.
		''' </summary>
		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                format As String, ByVal variables As IDictionary(Of String, Object), includeDS As Boolean, ByVal e As FormulaEvaluator) As String
			If e Is Nothing Then
				e = New FormulaEvaluator(Nothing)
			End If

			e.Variables.Clear()

			If Not variables Is Nothing Then
				For Each kvp As KeyValuePair(Of String, Object) In variables
					e.Variables.Add(kvp.Key, kvp.Value)
				Next
			End If

			If dataSourceForEvaluate Is Nothing Then
				' With no explicit record, the formula runs against this row's DataSource.
				e.DataSource = DataSource
			Else
				e.DataSource = dataSourceForEvaluate
			End If
			e.CallingControl = Me

			Dim result As Object = e.Evaluate(formula)

			' A Nothing result is returned as "", so callers such as SetQuickSelectorItem always
			' get a string.
			If result Is Nothing Then
				Return ""
			End If

			' The format is applied only when one is given and the formula does not already call
			' Format( itself. For example, formula "Salary" with format "c" is formatted here,
			' while "Format(Salary, 'c')" is returned through ToString.
			If ((Not String.IsNullOrEmpty(format)) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0)) Then
				Return BaseFormulaUtilsGEN.Format(result, format)
			Else
				Return result.ToString()
			End If
		End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                format As String, ByVal variables As IDictionary(Of String, Object), includeDS As Boolean) As String
			Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
		End Function

        ''' <summary>
        ''' Defaults includeDS to True and uses a fresh evaluator.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
                variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' The only short overload that lets the caller set includeDS; it uses the row's
        ''' DataSource.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

		''' <summary>
		''' Empty hook that Control_PreRender calls on every request before any reload.
		''' </summary>
		Public Overridable Sub RegisterPostback()
		End Sub

		''' <summary>
		''' The stored record is reloaded and validated before UI values are applied, so that only
		''' fields read by GetUIData differ from the database.
		''' </summary>
		Public Overridable Sub SaveData()
			' Load the data from the database
			Me.LoadData()

			Me.Validate()

            ' Read the data from the UI and store it in the database
            Me.GetUIData()

			' Save the record
			If Me.DataSource.IsAnyValueChanged Then
				Me.DataSource.Save()
				' The parent is found by the id "SelectorTableControl" and cast; both flags make
				' the parent table reload and rebind on its next PreRender.
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.Applications_QuickSelector.SelectorTableControl).DataChanged = True
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.Applications_QuickSelector.SelectorTableControl).ResetData = True
			End If

			' Set even when nothing was saved, so this row still reloads and rebinds in PreRender.
			Me.DataChanged = True
			Me.ResetData = True
		End Sub

		Public Overridable Sub GetUIData()
            ' Don't store the data in the UI controls to the database
            ' you have a Read-Only page
		End Sub

		''' <summary>
		''' Returns Nothing, meaning the row adds no filter.
		''' </summary>
		Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
			Dim changedcolumn As Boolean = False
			Return Nothing
		End Function

		Public Overridable Sub Validate()
		End Sub

		Public Overridable Sub Delete()
		
			' A new record has no stored key, so there is nothing to delete.
			If Me.IsNewRecord Then
				Return
			End If

			' The key is decoded from the XML string that DataBind stored in RecordUniqueId.
			Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
			BaseApplicationsTable.DeleteRecord(pk)

			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.Applications_QuickSelector.SelectorTableControl).DataChanged = True
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), JobApplicationSystem.UI.Controls.Applications_QuickSelector.SelectorTableControl).ResetData = True
		End Sub

		Protected Overridable Sub Control_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
			Try
				' The transaction covers the reload and rebind. Any exception is shown as a
				' JavaScript alert instead of being propagated, and EndTransaction in Finally runs
				' on both paths.
				BaseClasses.Utils.DbUtils.StartTransaction()
				Me.RegisterPostback()
				' The reload is skipped when the page already has an error, so the values the user
				' entered stay visible.
				If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
					Me.LoadData()
					Me.DataBind()
				End If
			Catch ex As Exception
				BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
			Finally
				BaseClasses.Utils.DbUtils.EndTransaction()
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

			' IsNewRecord comes back as the "True"/"False" string that SaveViewState writes; blank
			' or missing values leave the current setting unchanged.
			Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
			If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
				Me.IsNewRecord = Boolean.Parse(isNewRecord)
			End If

			' CheckSum is kept only in view state between requests, round-tripped here and in
			' SaveViewState.
			Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
			If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim() <> "" Then
				Me.CheckSum = myCheckSum
			End If
		End Sub

		Protected Overrides Function SaveViewState() As Object

			Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
			Me.ViewState("CheckSum") = Me.CheckSum

			Return MyBase.SaveViewState()
		End Function

#End Region

#Region "Previous Data"

		''' <summary>
		''' Hashtable created per instance and kept only for this request; nothing here puts it in
		''' view state.
		''' </summary>
		Private _PreviousUIData As New System.Collections.Hashtable()
		Public Overridable Property PreviousUIData() As System.Collections.Hashtable
			Get
				Return Me._PreviousUIData
			End Get
			Set(ByVal value As System.Collections.Hashtable)
				Me._PreviousUIData = value
			End Set
		End Property

#End Region

#Region "Public Properties"

		''' <summary>
		''' Kept in view state under a class-specific key, so the record id survives postbacks.
		''' </summary>
		Public Property RecordUniqueId() As String
			Get
				Return CType(Me.ViewState("BaseSelectorTableControlRow_Rec"), String)
			End Get
			Set(ByVal value As String)
				Me.ViewState("BaseSelectorTableControlRow_Rec") = value
			End Set
		End Property

		''' <summary>
		''' Typed view of the inherited _DataSource field; the cast assumes it holds an
		''' ApplicationsRecord.
		''' </summary>
		Public Property DataSource() As ApplicationsRecord
			Get
				Return CType(Me._DataSource, ApplicationsRecord)
			End Get
			Set(ByVal value As ApplicationsRecord)
				Me._DataSource = value
			End Set
		End Property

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
		''' Ordinary fields that are not saved to view state, so they start again at their defaults
		''' on each request.
		''' </summary>
		Public Property TotalPages() As Integer
			Get
				Return Me._TotalPages
			End Get
			Set(ByVal value As Integer)
				Me._TotalPages = value
			End Set
		End Property
		Private _TotalPages As integer

		Public Property PageIndex() As Integer
			Get
				Return Me._PageIndex
			End Get
			Set(ByVal value As Integer)
				Me._PageIndex = value
			End Set
		End Property
		Private _PageIndex As integer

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

#Region "Shortcut Properties"

		
		''' <summary>
		''' Searched recursively on every access rather than cached.
		''' </summary>
		Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
			End Get
		End Property
		
#End Region

#Region "Helper Functions"

		Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
			' URL expressions are evaluated by the page, with this row as the control that
			' supplies record values.
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
		End Function
		Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
			Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
		End Function

		''' <summary>
		''' A failure in GetRecord is swallowed, because URLs without "{" placeholders can still be
		''' processed without a record. A placeholder with no record raises the localized error.
		''' </summary>
		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
			Dim rec As ApplicationsRecord = Nothing
			Try 
				rec = Me.GetRecord()
			Catch exp As Exception
				'Some expressions could still be processed if the record is not accessible.
			End Try
			If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Localization.
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			Return EvaluateExpressions(url, arg, rec, bEncrypt)
		End Function

		Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
			Dim rec As ApplicationsRecord = Nothing
			Try
				rec = Me.GetRecord()
			Catch exp As Exception
				'Some expressions could still be processed if the record is not accessible.
			End Try
			If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
				' Localization.
				Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			' When includeSession is False, the five-argument form is used with session values
			' excluded.
			If includeSession Then
				Return EvaluateExpressions(url, arg, rec, bEncrypt)
			Else
				Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
			End If
		End Function

		''' <summary>
		''' The in-memory DataSource is preferred, then a lookup by id. Unlike LoadData, an empty id
		''' string still goes to the table lookup, and only a Nothing id throws.
		''' </summary>
		Public Overridable Function GetRecord() As ApplicationsRecord
			If Me.DataSource IsNot Nothing Then
				Return Me.DataSource
			End If

			If Me.RecordUniqueId IsNot Nothing Then
				Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
			End If

			Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

		End Function

		

		''' <summary>
		''' Shadows Page with the application page type; the cast throws if the control is hosted on
		''' any other page type.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return CType(MyBase.Page, BaseApplicationPage)
			End Get
		End Property

#End Region

End Class

#End Region

End Namespace
