' Renders one education record as a clickable row of a quick-selector table and saves or deletes
' that record. LoadData picks the record by its unique id, or makes a new one. DataBind fills the
' display text and then wires each HTML table row to client script that passes the row's key and
' display value to the page's QSSelection quick selector. The URL parameters Target, IndexField,
' Formula, DFKA and Mode drive that wiring. PreRender reloads and rebinds inside a database
' transaction when data changed. Saving or deleting flags the parent SelectorTableControl to
' reload, and view state carries the record id, new-record flag and checksum across postbacks.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Utils


#End Region

Namespace Controls.Education_QuickSelector

#Region "Section 1: Do not modify this section."

''' <summary>
''' Row control bound to a single EducationRecord; many instances sit inside a SelectorTableControl,
''' one per displayed record.
''' </summary>
Public Class BaseSelectorTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Delegate bound to whichever EvaluateFormula overload matches the delegate type, so this
        ''' row's formula evaluator can be handed to data-source code as a callback.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

#End Region

#Region "Section 2: Do not modify this section."

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        End Sub

        ''' <summary>
        ''' A null, empty or whitespace-only RecordUniqueId counts as no id and yields a fresh
        ''' unsaved EducationRecord; otherwise the record is fetched by its XML key string.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not (Me.RecordUniqueId Is Nothing) AndAlso Not (Me.RecordUniqueId.Trim = "") Then
				Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
				Exit Sub
            End If
            Me.DataSource = New EducationRecord()
        End Sub

        ''' <summary>
        ''' Order matters: the base bind runs first, session-held control values are cleared, then
        ''' display text and click wiring are applied only when a DataSource exists.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

            ' The following code includes fields from the form in QuickSelectorItem text. Modify it to set the text that you want.
			Me.SetQuickSelectorItem()

            ' Defaults to new and is cleared only for records already stored, so a fresh
            ' EducationRecord from LoadData stays marked new and Delete later ignores it.
            Me.IsNewRecord = True

            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                If Me.DataSource.GetID IsNot Nothing Then
                    ' Stores the key as XML so later postbacks can refetch the record in LoadData
                    ' and parse it back in Delete with KeyValue.XmlToKey.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

			Me.RegisterRowForSelection()
        End Sub

		''' <summary>
		''' The display text comes from a formula that calls
		''' SelectorTableControl.GetQuickSelectorDisplayText with this row; the row must contain a
		''' Literal named QuickSelectorItem to receive it.
		''' </summary>
		Public Overridable Sub SetQuickSelectorItem()
			Me.QuickSelectorItem.Text = Me.EvaluateFormula("SelectorTableControl.GetQuickSelectorDisplayText(SelectorTableControlRow)")
		End Sub

		''' <summary>
		''' Each URL parameter is decoded only when its raw request value is non-empty, so absent
		''' parameters keep their empty or False defaults.
		''' </summary>
		Public Overridable Sub RegisterRowForSelection()
			Dim indexField As String = ""
			Dim returnField As String = ""
			Dim returnFormula As String = ""
			Dim target As String = ""
			Dim bIsMulti As Boolean = False

			If Not String.IsNullOrEmpty(Page.Request("Target")) Then
				target = Page.GetDecryptedURLParameter("Target")
			End If
			If Not String.IsNullOrEmpty(Page.Request("IndexField")) Then
				indexField = Page.GetDecryptedURLParameter("IndexField")
			End If
			If Not String.IsNullOrEmpty(Page.Request("Formula")) Then
				returnFormula = Page.GetDecryptedURLParameter("Formula")
			End If
			If Not String.IsNullOrEmpty(Page.Request("DFKA")) Then
				returnField = Page.GetDecryptedURLParameter("DFKA")
			End If
			If Not String.IsNullOrEmpty(Page.Request("Mode")) Then
				' Only the exact mode FieldFilterMultiSelection enables multi-select; any other
				' mode behaves as single selection.
				bIsMulti = (Page.GetDecryptedURLParameter("Mode") = "FieldFilterMultiSelection")
			End If

			' Without both a target and an index field there is nothing to select into, so the row
			' is left without click handling.
			If target = "" Then Exit Sub
			If indexField = "" Then Exit Sub

			' The key value comes from the column whose name matches IndexField under any of its
			' names, converted to text.
			Dim indexValueField = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString
			Dim valueString As String = ""
			' Display value precedence: a Formula parameter wins, then the DFKA column, and
			' otherwise the key value itself is shown.
			If returnFormula <> "" Then
				Dim variables As New Dictionary(Of String, Object)
				' Exposes the record to the formula under the table's code name, so the formula
				' can refer to the current row's fields by that name.
				variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
				valueString = Me.EvaluateFormula(returnFormula, Me.DataSource, "", variables)
			ElseIf returnField <> "" Then
				valueString = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(returnField)).ToString
			Else
				valueString = indexValueField
			End If

			If indexValueField Is Nothing Then indexValueField = ""
			' A missing display value falls back to the key, so the client call always gets a
			' non-null text.
			If valueString Is Nothing Then valueString = indexValueField

			' The selector is searched across the whole page by ID; the cast expects it to be a
			' QuickSelector control.
			Dim qs As QuickSelector = CType(Page.FindControlRecursively("QSSelection"), QuickSelector)

			Dim bIsSelected As Boolean = False

			Dim lic As ListItemCollection = qs.Items
			' A row counts as already selected when the selector holds an item with the same text
			' and value, which gives the row the QStrSelected class below.
			If lic.Contains(New ListItem(valueString, indexValueField)) Then bIsSelected = True

			Dim c As System.Web.UI.Control
			For Each c In Me.Controls
				' Only direct children whose type is exactly HtmlTableRow are wired; subclasses
				' and nested rows are not matched.
				If c.GetType Is GetType(System.Web.UI.HtmlControls.HtmlTableRow) Then
					Dim tr As System.Web.UI.HtmlControls.HtmlTableRow = CType(c, System.Web.UI.HtmlControls.HtmlTableRow)
					' Both values are escaped for a single-quoted JavaScript string, with
					' backslashes first so later escapes are not doubled. Line breaks in the key
					' become \r and \n and stay exact, while in the display value they become
					' spaces. For example a key of O'Brien is emitted as O\'Brien.
					tr.Attributes("onclick") = "selectorMultiSelectRowClick(this, '" & qs.ClientID & "', '" & indexValueField.Replace("\", "\\").Replace(Microsoft.VisualBasic.ChrW(13), "\r").Replace(Microsoft.VisualBasic.ChrW(10), "\n").Replace("'", "\'") & "', '" & valueString.Replace("\", "\\").Replace(Microsoft.VisualBasic.ChrW(13), " ").Replace(Microsoft.VisualBasic.ChrW(10), " ").Replace("'", "\'") & "', '');"
					' In single-selection mode the click also commits at once; multi-select leaves
					' committing to a separate action.
					If bIsMulti = False Then
						tr.Attributes("onclick") &= "CommitSelection();"
					End If
					If bIsSelected = True Then
						tr.Attributes("class") = "QStrSelected"
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Core evaluator that every overload ends in. A supplied evaluator is reused but its
		''' variables are cleared first, so earlier values never leak into this call. With no record
		''' given it uses this row's record. A null result becomes an empty string.
		''' </summary>
		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As JobApplicationSystem.Data.FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim variableEnum As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While variableEnum.MoveNext
                    e.Variables.Add(variableEnum.Current.Key, variableEnum.Current.Value)
                End While
            End If
			If dataSourceForEvaluate Is Nothing Then
				e.DataSource = CType(Me.DataSource, EducationRecord)
			Else
				e.DataSource = dataSourceForEvaluate
			End If
            e.CallingControl = Me
            Dim retVal As Object = e.Evaluate(formula)
            If retVal Is Nothing Then
                Return ""
            End If
			If Not String.IsNullOrEmpty(format) Then
				' Formatting is skipped when the formula already calls Format(, so its result is
				' not formatted twice; an empty formula with a format still gets formatted.
				If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
					Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(retVal, format)
				End If
			End If
            Return retVal.ToString()
        End Function

        ''' <summary>
        ''' The shorter overloads below all route into the six-argument version. Those without a
        ''' format pass Nothing, so their results are never formatted, and those without an
        ''' evaluator get a fresh FormulaEvaluator.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
			Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True)
		End Function

        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing)
        End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As JobApplicationSystem.Data.FormulaEvaluator) As String
			Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
		End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
			Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
		End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
			Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS)
		End Function

		Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
			Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
		End Function

		Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Reloads the record before reading UI values, so edits are applied to current data rather
        ''' than a stale copy. It writes to the database only when some value changed, yet always
        ''' flags this row so PreRender rebinds it.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()

            Me.Validate()

            Me.GetUIData()

            If (Me.DataSource.IsAnyValueChanged) Then
                Me.DataSource.Save()

                ' The parent is found by control name and cast with DirectCast, which throws if
                ' that control is not a SelectorTableControl; flagging it makes the whole table
                ' reload after the save.
                DirectCast(MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
				DirectCast(MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
            End If

            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()

        End Sub

        ''' <summary>
        ''' Returning Nothing means this row adds no filter of its own.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Return Nothing
        End Function

        Public Overridable Sub Validate()
        End Sub

		''' <summary>
		''' A new record has no stored key to delete, so the call does nothing for it.
		''' </summary>
		Public Overridable Sub Delete()
			If (Me.IsNewRecord = True) Then
				Return
			End If

			Dim pk As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)

			BaseEducationTable.DeleteRecord(pk)

			' Signals the parent table to reload so the deleted row disappears on the next render.
			DirectCast(MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).DataChanged = True
			DirectCast(MiscUtils.GetParentControlObject(Me, "SelectorTableControl"), SelectorTableControl).ResetData = True
		End Sub

		''' <summary>
		''' Reload and rebind run only when the page has no error and the page was refreshed or this
		''' row was flagged changed or reset. Any exception becomes a JavaScript alert registered
		''' under BUTTON_CLICK_MESSAGE, and the transaction is ended in Finally whether or not
		''' loading failed.
		''' </summary>
		Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
			Try
				DbUtils.StartTransaction
				Me.RegisterPostback()
				If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                     ' Load data from the database. If this is a post-back then ensure that the
                     ' data is reloaded only if the data was changed.
					Me.LoadData()

                    ' Bind data to the controls.
                    Me.DataBind()
                End If
            Catch ex As Exception
                ' Report the error message to the end user
                MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
        ''' Restores the values written by SaveViewState; a missing or blank entry leaves the
        ''' current value in place. Boolean.Parse accepts the True or False text that SaveViewState
        ''' writes.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not (isNewRecord Is Nothing) AndAlso (isNewRecord.Trim <> "") Then
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)

            If Not (myCheckSum Is Nothing) AndAlso (myCheckSum.Trim <> "") Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

		''' <summary>
		''' Both values are stored before the base call so they are part of the state it returns.
		''' </summary>
		Protected Overrides Function SaveViewState() As Object
			Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
			Me.ViewState("CheckSum") = Me.CheckSum

			Return MyBase.SaveViewState()
		End Function

#End Region



#Region "Section 4: You can modify the methods in this section."


		''' <summary>
		''' Each row instance starts with its own empty table.
		''' </summary>
		Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()

		Public Overridable Property PreviousUIData() As System.Collections.Hashtable
			Get
				Return Me._PreviousUIData
			End Get
			Set(ByVal value As System.Collections.Hashtable)
				Me._PreviousUIData = value
			End Set
		End Property




		''' <summary>
		''' Kept in ViewState so the XML key survives postbacks; LoadData, GetRecord and Delete all
		''' depend on it.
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
        ''' Typed view of the base _DataSource field; the getter's cast throws if that field holds a
        ''' record of another type.
        ''' </summary>
        Public Overloads Property DataSource() As EducationRecord
            Get
                Return CType(Me._DataSource, EducationRecord)
            End Get
            Set(ByVal value As EducationRecord)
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


        ''' <summary>
        ''' Looked up recursively on every access rather than cached, so each use searches the row's
        ''' control tree.
        ''' </summary>
        Public ReadOnly Property QuickSelectorItem() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "QuickSelectorItem"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' The three-argument form lets the page expand the URL with this row as context, while the
        ''' four-argument form below uses the row's own EvaluateExpressions.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

		Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
			Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
		End Function

		''' <summary>
		''' Failures in GetRecord are swallowed. A missing record is fatal only when the URL
		''' contains a { placeholder that needs record data; a URL without braces is expanded with
		''' no record.
		''' </summary>
		Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
			Dim record As EducationRecord = Nothing

			Try
				record = Me.GetRecord()
			Catch ex As Exception
			End Try

			If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			Return EvaluateExpressions(url, arg, CType(record, BaseClasses.IRecord), bEncrypt)
        End Function


		Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
			Dim record As EducationRecord = Nothing

			Try
				record = Me.GetRecord()
			Catch ex As Exception
			End Try

			If record Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			End If
			' When session values are excluded, the call goes to the overload that takes an extra
			' False argument.
			If includeSession Then
				Return EvaluateExpressions(url, arg, CType(record, BaseClasses.IRecord), bEncrypt)
			Else
				Return EvaluateExpressions(url, arg, CType(record, BaseClasses.IRecord), bEncrypt, False)
			End If
		End Function

		''' <summary>
		''' Prefers the record already loaded and fetches by id only when none is loaded. With
		''' neither available it throws a localized error, which EvaluateExpressions catches.
		''' </summary>
		Public Overridable Function GetRecord() As EducationRecord
			If Not Me.DataSource Is Nothing Then
				Return Me.DataSource
			End If
			If Not RecordUniqueId Is Nothing Then
				Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
			End If
			' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
		End Function


        ''' <summary>
        ''' Narrows the page to BaseApplicationPage so its helpers are available; DirectCast throws
        ''' if the row is hosted on any other page type.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
#End Region

    End Class

    'end of class

End Namespace
