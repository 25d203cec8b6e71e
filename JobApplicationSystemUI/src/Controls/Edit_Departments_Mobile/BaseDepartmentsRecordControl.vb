#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils.ValidatorUtils
Imports BaseClasses.Utils
Imports JobApplicationSystem
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports JobApplicationSystem.UI.Controls
Imports JobApplicationSystem.UI.Controls.Edit_Departments_Mobile

#End Region

Namespace Controls.Edit_Departments_Mobile

#Region "Class BaseDepartmentsRecordControl"

''' <summary>
''' The generated superclass for the <see cref="DepartmentsRecordControl"></see> class.
''' </summary>
''' <remarks>
''' This class is not intended to be instantiated directly.  To obtain an instance of this class, 
''' use the methods of the <see cref="DepartmentsRecordControl"></see> class.
''' </remarks>
''' <seealso cref="DepartmentsRecordControl"></seealso>

Public Class BaseDepartmentsRecordControl
	Inherits BaseApplicationRecordControl

#Region "Control Event Handlers"

	''' <summary>
	''' The handler called when the page containing this control is initialized.
	''' </summary>

	Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init

	End Sub

	''' <summary>
	''' The handler called when the page containing this control is being loaded.
	''' </summary>
	''' <remarks>
	''' <br />
	''' </remarks>

	Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
		' Event wiring happens on every load, because handlers attached with AddHandler are not
		' kept across postbacks.
		AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
		'Attaching Event Handlers for Column Level Events
		AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
		AddHandler Me.Name.TextChanged, AddressOf Name_TextChanged

	End Sub

#End Region

#Region "Methods"

	''' <summary>
	''' AddressOf on an Overridable method dispatches virtually, so an override of EvaluateFormula
	''' in the extended class is what this delegate calls.
	''' </summary>
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula


      ' Private variables to hold values for properties (if any)

      ' Use this Dictionary if PreviousUIData feature is enabled for any of
      ' the input or multichoice controls on the page.

      Private _PreviousUIData As New Hashtable

#Region "JavaScript Functions Used by Controls"

#End Region
		
	''' <summary>
	''' The handler called when the page containing this control loads the data for the controls.
	''' </summary>
	''' <remarks>
	''' The default implementation looks at the URL parameters to load the appropriate record.
	''' <br />
	''' </remarks>

    Public Overridable Sub LoadData()

        'for more complex cases where a custom query maybe necessary, this may need to be overriden
        ' in the extended Record Control as well.
        'Generally this method should load the data for the main datasource and then call the
        ' DataBind method.

        If (Not Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
            ' A key kept in ViewState from an earlier bind takes priority over the query string,
            ' so postbacks reload the same record by its key without parsing the URL again.
            Me.DataSource = BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If

        ' CreateWhereClause throws when the "Departments" query parameter is missing or blank, so
        ' this line needs that parameter unless RecordUniqueId was already set.
        Dim wc As WhereClause = Me.CreateWhereClause
        Dim panel As Panel = CType(MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)

        If (Not panel Is Nothing) Then
            panel.Visible = True
        End If

        If Not wc Is Nothing AndAlso wc.RunQuery Then
            ' At most two rows are fetched, starting at row 0, and only the first is used. The
            ' query only needs to tell "none" from "at least one".
            Dim recList() As DepartmentsRecord = BaseDepartmentsTable.GetRecords(wc, Nothing, 0, 2)

            ' With no match, the panel is hidden. SaveData then returns early, because it checks
            ' the panel's visibility after calling LoadData.
            If (recList.Length = 0) Then
                'Set Not Found Condition
                'when no record is matched by the wc, the panel is hidden
                'so that an appropriate message can be displayed to the user.
                wc.RunQuery = False
                If (Not panel Is Nothing) Then
                    panel.Visible = False
                End If
            Else
                ' temp code until we decide which record to load.
                Me.DataSource = BaseDepartmentsTable.GetRecord(recList(0).GetID.ToXmlString(), True)
            End If

        Else
            ' With no usable where clause, the control binds to a new, unsaved record with the
            ' panel hidden, so later code still has a non-null DataSource.
            Me.DataSource = New DepartmentsRecord()
            If (Not panel Is Nothing) Then
                panel.Visible = False
            End If
        End If

    End Sub

	''' <summary>
	''' The handler called when the page containing this control binds the data to controls.
	''' </summary>
	''' <remarks>
	''' The default implementation calls each column's DataBind() method turn.
	''' <br />
	''' </remarks>
	Public Overrides Sub DataBind()
		'call the base class
		MyBase.DataBind()
		' Check if the DataSource is available

		Me.ClearControlsFromSession()
		' Session state for the controls is cleared even when there is no record. In that case the
		' controls keep whatever values they already had.
		If Me.DataSource Is Nothing Then
			Return
		End If
		' Call the Set methods for each controls on the panel
		Me.SetImage()
		Me.SetImageLabel()
		Me.SetName()
		Me.SetNameLabel()
		Me.SetPhoto()
		Me.SetPhotoLabel()
		Me.SetCancelButton()

		' IsNewRecord follows IsCreated. A created record's ID is stored in RecordUniqueId, so the
		' next LoadData takes the key branch.
		IsNewRecord = True
		If Me.DataSource.IsCreated Then
			IsNewRecord = False
			If Me.DataSource.GetID IsNot Nothing Then
				RecordUniqueId = Me.DataSource.GetID.ToXmlString()
			End If
		End If

		Dim isAnyPrimaryKeyNull As Boolean = False

	End Sub

	'Get the values for each of the columns	

	''' <summary>
	''' This Method is called by DataBind method of the control, populates the Image control with its value
	''' </summary>

	Public Overridable Sub SetImage()

		' Check if DataSource is initialized

		If (Not Me.DataSource Is Nothing) Then
			' If value is NOT NULL in the database...
			If (Me.DataSource.ImageSpecified) Then
                ' Set the "Text" of the Image control.
				Dim formattedValue As String = Me.DataSource.Format(BaseDepartmentsTable.Image)
                Me.Image.Text = formattedValue
            Else 
                'Set to its default value, which may be "NULL"
                Me.Image.Text = BaseDepartmentsTable.Image.Format(BaseDepartmentsTable.Image.DefaultValue)
            End If
        Else
			Me.Image.Text = BaseDepartmentsTable.Image.Format(BaseDepartmentsTable.Image.DefaultValue)
		End If
        ' Control_Load attaches this handler too, and each bind adds one more subscription. An
        ' override of Image_TextChanged should tolerate running more than once per change.
        AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
	End Sub


      
	''' <summary>
	''' This Method is called by DataBind method of the control, populates the Name control with its value
	''' </summary>

	Public Overridable Sub SetName()

		' Check if DataSource is initialized

		If (Not Me.DataSource Is Nothing) Then
			' If value is NOT NULL in the database...
			If (Me.DataSource.NameSpecified) Then
                ' Set the "Text" of the Name control.
				Dim formattedValue As String = Me.DataSource.Format(BaseDepartmentsTable.Name)
                Me.Name.Text = formattedValue
            Else 
                'Set to its default value, which may be "NULL"
                Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
            End If
        Else
			Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
		End If
        ' Name_TextChanged is attached here as well as in Control_Load, with the same repeat
        ' behaviour as Image.
        AddHandler Me.Name.TextChanged, AddressOf Name_TextChanged
	End Sub


      
    ''' <summary>
    ''' This Method is called by DataBind method of the control, populates the Photo control with its value
    ''' and visibility
    ''' </summary>
    Public Overridable Sub SetPhoto()

        ' Check if DataSource is initialized
        If (Not Me.DataSource Is Nothing) Then
            ' If value is NOT NULL in the database...
            If Me.DataSource.PhotoSpecified Then
                ' Set the "ImageUrl" of the Photo control.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Page.Encrypt("Departments", True), Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100D)
                ' Show the image. 
                Me.Photo.Visible = True
            Else
                ' With no stored photo, the image is hidden rather than given an empty URL.
                Me.Photo.Visible = False
            End If
        Else
            Me.Photo.Visible = False
        End If
    End Sub

	''' <summary>
	''' This Method is called by DataBind method of the control for the column label ImageLabel
	''' </summary>

	Public Overridable Sub SetImageLabel()
	End Sub
	''' <summary>
	''' This Method is called by DataBind method of the control for the column label NameLabel
	''' </summary>

	Public Overridable Sub SetNameLabel()
	End Sub
	''' <summary>
	''' This Method is called by DataBind method of the control for the column label PhotoLabel
	''' </summary>

	Public Overridable Sub SetPhotoLabel()
	End Sub


	''' <summary>
	''' An overridable method to reset the control; the default implementation does nothing.
	''' </summary>

	Public Overridable Sub ResetControl()
	End Sub

	' Override this method to provide a custom way to evaluate expressions.
	' "expression" - expression to evaluate, ex: {0}.MyField + {1}.MyField2
	' "dataSourceForEvaluate" - BaseRecord object containing values for non-{0} placeholders, 
	'                                        pass null value if only {0} is used
	' "format" - overrides the Formula format if present
	' "variables" - (optional) IDictionary<String,Object> of variable and their values, if null no variables passed
	'          Pass a null value if no variables are to be passed.
	' "includeDS" - (optional) internal parameter to the method
	' "e" - an instance of a Formula evaluator(this can be used if more than one formula need to be evaluated in one shot)
	' Return "String" value from the evaluation, return "" if the expression cannot be evaluated
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String

		' Callers may pass one evaluator for several formulas. When none is passed, a fresh one is
		' made per call.
		If (e Is Nothing) Then
			e = New FormulaEvaluator(Nothing)
		End If

		' Variables are cleared first, so values from an earlier evaluation on a shared evaluator
		' never carry over into this one.
		e.Variables.Clear()
		Dim resultObj As Object
		If (variables IsNot Nothing) Then
			Dim it As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
			Do While it.MoveNext()
				e.Variables.Add(it.Current.Key, it.Current.Value)
			Loop
		End If

		' With no record passed, {0} placeholders resolve against this control's own record.
		If (dataSourceForEvaluate Is Nothing) Then
			e.DataSource = Me.DataSource
		Else
			e.DataSource = dataSourceForEvaluate
		End If

		' set the calling control, this can be used to get the control name if
		' there is an error, and sets the datasource appropriately.
		e.CallingControl = Me
		resultObj = e.Evaluate(formula)
		' A formula that evaluates to nothing yields an empty string, never Nothing.
		If (resultObj Is Nothing) Then
			Return ""
		End If
		If (Not String.IsNullOrEmpty(format)) Then
			' The format argument is applied only when the formula does not call Format( itself.
			' For example, "Format({0}.X, 'c')" with format "n2" returns the formula's own result
			' unformatted by "n2".
			If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
				Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
			End If
		End If
		Return resultObj.ToString()

	End Function

	''' <summary>
	''' The shorter overloads below all forward to the full version, defaulting includeDS to True
	''' and the evaluator to Nothing.
	''' </summary>
	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object)) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(formula As String) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	End Function

	
	
	''' <summary>
	''' An overridable method available that is used to register any postbacks which are not automatically detected
	''' </summary>
	''' <remarks>
	''' No Control's specific postback can be left unregistered, failing which Change Events will not be fired.
	''' <br />
	''' </remarks>

	Public Overridable Sub RegisterPostback()

	End Sub

		
#Region "Data Saving Functions "

	''' <summary>
	''' This method performs the necessary type conversions and sets the 
	''' values on the DataSource.  The actual save to the database
	''' happens in the DataSource's Save method.
	''' </summary>

	Public Overridable Sub SaveData()

		' The record is reloaded before the UI values are applied, so the changes land on the
		' stored row rather than on a record left over from an earlier bind.
		Me.LoadData()

		Dim panel As Panel = CType(MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)
		
		' Only a panel that exists and is hidden stops the save. If no panel is found, the save
		' goes on.
		If IsNothing(panel) = False AndAlso panel.Visible = False Then
			Return
		End If
		
		' continue with save

		If (IsNothing(Me.DataSource) ) Then
			Return
		End If

		' validate the data before saving
		Me.Validate()
		

		' Populate all the columns with data from the UI.
		Me.GetUIData()
		
		' commit the changes to the database
        If Me.DataSource.IsAnyValueChanged = True Then
            ' The database is written only when a parsed value differs. The flags below are set
            ' either way, so PreRender still rebinds.
            Me.DataSource.Save()
        End If


		
		' DataChanged and ResetData make Control_PreRender reload and rebind, showing the saved
		' values.
		Me.DataChanged = True
		Me.ResetData = True
	End Sub

	Public Overridable Sub GetUIData()
			Me.GetImage()
			Me.GetName()


	End Sub 

    Public Overridable Sub GetImage()
        ' Parse converts the text to the column's type before it is stored on the record.
        Me.DataSource.Parse(Me.Image.Text, BaseDepartmentsTable.Image)


    End Sub
    Public Overridable Sub GetName()
        Me.DataSource.Parse(Me.Name.Text, BaseDepartmentsTable.Name)


    End Sub


#End Region

#Region "Methods to render controls"

#End Region
#Region "Methods to set column error code and error message on the controls"

#End Region

#Region "Methods to get the Client Masks and Validators"

#End Region


#End Region

#Region "Search Criteria Functions"

	''' <summary>
	''' This function creates the WhereClause that is used to load the record, this is one of the only pieces of
	''' auto-generated code that is put into a separate file so that it is not overwritten on the next-generation.
	''' </summary>
	
	Public Overridable Function CreateWhereClause() As  WhereClause 
		Dim hasParams As Boolean = False  ' assume no input parameters are passed in the query string.
		' The inner filter is cleared on the shared table instance so that a filter set elsewhere
		' does not narrow this lookup.
		DepartmentsTable.Instance.InnerFilter = Nothing
		' The WhereClause that will be created for the loading the data for main datasource
		Dim pv_ID0 As String  
		Dim wc As WhereClause = New WhereClause()

			' Extract the value for {ID0} from the query string.
			pv_ID0 = Page.Decrypt(Me.Page.Request.QueryString("Departments"))
			' The resource message has {URL} replaced by the parameter name, so the error names
			' "Departments".
			If pv_ID0 Is Nothing OrElse pv_ID0.Trim = "" Then
				Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Departments")) 
			End If

			' store the primary key values in the session, so that the control using the datasource can get to them. 
			System.Web.HttpContext.Current.Session("QueryString in Edit-Departments-Mobile") = pv_ID0


			' parse the query string for the ID0, and add the selection.
			If KeyValue.IsXmlKey(pv_ID0) Then 
				' Both an XML key and a plain ID value are accepted. The XML form is unpacked to
				' the ID0 column value before it is compared.
				Dim kv As KeyValue = KeyValue.XmlToKey(pv_ID0)
				wc.iAND(BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, kv.GetColumnValueString(BaseDepartmentsTable.ID0))
			Else
                wc.iAND(BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pv_ID0)
			End If
		Return wc


	End Function

	''' <summary>
	''' This function creates the WhereClause that is used if this control is used in an ajax auto-type-ahead field, this is one of
	''' the only pieces of auto-generated code that is put into a separate file so that it is not overwritten on the next-generation.
	''' </summary>

	Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String) As WhereClause
		DepartmentsTable.Instance.InnerFilter = Nothing
		Dim AppRelativeVirtualPath As String
		Dim isAjaxSuggestControl As Boolean
	    Dim wc As WhereClause = New WhereClause()
		isAjaxSuggestControl = False

		' No conditions are added to the clause returned below.
		AppRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

		Return wc
	End Function

    ''' <summary>
    ''' This function is called when with every keystroke when a user uses an ajax auto-type-ahead field, and formats the values that are returned to the user
    ''' as the suggestion list.
    ''' </summary>
    ''' <param name="prefixText"></param>
    ''' <param name="resultItem"></param>
    ''' <param name="columnLength"></param>
    ''' <param name="AutoTypeAheadDisplayFoundText"></param>
    ''' <param name="autoTypeAheadSearch"></param>
    ''' <param name="AutoTypeAheadWordSeparators"></param>
    ''' <param name="resultList"></param>
    ''' <returns></returns>
    Public Overridable Function FormatSuggestions( _
		ByVal prefixText As String, _
		ByVal resultItem As String, _
		ByVal columnLength As Integer, _
		ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, _
		ByVal AutoTypeAheadWordSeparators As String, _
		ByVal resultList As System.Collections.ArrayList _
) As Boolean
		' This overload leaves HTML in place; stripHTML defaults to False.
		Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
	End Function


	Public Overridable Function FormatSuggestions( _
		ByVal prefixText As String, _
		ByVal resultItem As String, _
		ByVal columnLength As Integer, _
		ByVal AutoTypeAheadDisplayFoundText As String, _
        ByVal autoTypeAheadSearch As String, _
		ByVal AutoTypeAheadWordSeparators As String, _
		ByVal resultList As System.Collections.ArrayList, _
		ByVal stripHTML As Boolean _
) As Boolean
		' We don't want to show matched text with HTML tags
		' Though this can be done in future, but the logic will be complex
		' and the performance will go down
		' So stripping the html for matched text if any

		If (stripHTML) Then
			prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
			resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
		End If

		' Both sides are upper-cased with the current culture. The result is -1 when the prefix is
		' absent and 0 when the item starts with it; later branches depend on that 0.
		Dim matchIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

		Dim ReturnText As String = ""
		Dim WordFound As Boolean = False
		Dim TextAdded As Boolean = False

		' Display any words in the search string that start with the prefix text, if the setting is WordsStartingwithPrefixText
		If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("WordsStartingwithSearchString")) And Not matchIndex = 0 Then
		
			' Search for the occurence of prefix text after a word separator, for example if the Search String is "JOB" and
			' the ResultItem is "BIG JOB PROPOSAL ON JOB ROAD" then first match of "JOB" should be at "JOB PROPOSAL" and then at "JOB ROAD"
			Dim Reg1 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
		
			' Reg1 finds the first place where a word separator is followed by the prefix, so a
			' match at the start of a later word wins over one inside a word.
			If Reg1.IsMatch(resultItem) Then
				matchIndex = Reg1.Match(resultItem).Index
				WordFound = True
			End If

			If matchIndex >= 0 AndAlso Not resultItem.Chars(matchIndex).ToString() = " " Then

				Dim Reg2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				If Reg2.IsMatch(resultItem) Then
					matchIndex = Reg2.Match(resultItem).Index
					WordFound = True
				End If
			End If


		End If
		
		' the reason we strip text is so that the match contained inside html tags is not chosen.  So for e.g.
		' if you have a link <a href="link">Linktext</a Then searching for href shold not match.
		' similary for BR tags, they are replaced by a space, so there could be a case where an extra space could exist ignore these
		' 
		If matchIndex = 0 Or WordFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("AnywhereInString")) = True Then


			' In this mode the suggestion starts at the match. If the text from matchIndex to the end
			' is longer than columnLength, it is cut to whole words going forward.
			If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("AtBeginningOfMatchedString")) Then

				Dim Reg2 As System.Text.RegularExpressions.Regex

				Reg2 = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

				If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("AnywhereInString")) = True Then
					If Reg2.IsMatch(resultItem) Then
						matchIndex = Reg2.Match(resultItem).Index
						WordFound = True
					End If
				End If

				' For example, an item of length 50 with matchIndex 10 and columnLength 30 leaves 40
				' characters, which is more than 30. The text is then cut between positions 10 and
				' 40.
				If Len(resultItem) - matchIndex <= columnLength Then
					If matchIndex = 0 Then
						ReturnText = resultItem
					Else
						ReturnText = resultItem.Substring( matchIndex )
					End If
				Else
					ReturnText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex, matchIndex + columnLength, BaseClasses.Utils.StringUtils.Direction.forward)
				End If
			ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("InMiddleOfMatchedString")) Then
				' CInt rounds half to even. columnLength 30 gives 15, and columnLength 25 gives
				' 12, not 13.
				Dim halfColumnLength As Integer = CInt(columnLength / 2)
				If Len(resultItem) <= columnLength Then
					ReturnText = resultItem

				ElseIf matchIndex + Len(prefixText) >= Len( resultItem ) - 1 OrElse Len( resultItem ) - matchIndex < halfColumnLength Then
					' When the match sits near the end, the window is the last columnLength
					' characters, cut backward to whole words.
					ReturnText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len( resultItem ) - 1 - columnLength, Len( resultItem ) - 1, BaseClasses.Utils.StringUtils.Direction.backward)
				ElseIf matchIndex <= halfColumnLength Then		
					' When the match is within the first half window, the window is simply the
					' first columnLength characters.
					ReturnText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.forward)
				
				Else
					' Otherwise the match is roughly centred. For example, matchIndex 40, halfColumnLength
					' 15 and columnLength 30 give a window from 25 to 55.
					ReturnText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - halfColumnLength, matchIndex - halfColumnLength + columnLength, BaseClasses.Utils.StringUtils.Direction.both)
				End If
			ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals(BaseClasses.Utils.StringUtils.InvariantLCase("AtEndOfMatchedString")) Then 					
				Dim Reg1 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				
				' This looks for the next whitespace after the end of the match, so the suggestion ends
				' at the end of the matched word. With none found, it ends at the end of the item.
				Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(matchIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
				If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), matchIndex + 1) Else endOfMatch = matchIndex + 1
				If Reg1.IsMatch(resultItem, endOfMatch) Then
					matchIndex = Reg1.Match(resultItem, endOfMatch).Index
				Else
					matchIndex = resultItem.Length
				End If
				
				If matchIndex > Len(resultItem) Then matchIndex = Len(resultItem)
					
				' If the end point falls within columnLength, the text from the start is kept
				' whole. Otherwise the columnLength characters before the end point are kept.
				If matchIndex <= columnLength Then
					ReturnText = resultItem.Substring( 0, matchIndex)
				Else 
					ReturnText = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, matchIndex - columnLength, matchIndex, BaseClasses.Utils.StringUtils.Direction.backward)
				End If
			
			End If				
			
			' Trimming to whole words can cut the prefix out of the window. Such a suggestion is
			' dropped rather than shown without the typed text.
			Dim tempIndex As Integer = ReturnText.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
			If tempIndex < 0 Then
				Return False
			End If

			Dim Reg7 As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

			Dim firstLineBreak As Integer = -1
			' Everything from the first line break after the match is cut off. The text before
			' tempIndex is unchanged, so tempIndex stays valid for the backward search below.
			If Reg7.IsMatch(ReturnText, tempIndex) Then
				firstLineBreak = Reg7.Match(ReturnText, tempIndex).Index
			End If

			If firstLineBreak > -1 Then
				ReturnText = ReturnText.Substring(0, firstLineBreak)
			End If

			Dim Reg8 As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)

			Dim lastLineBreak As Integer = -1
			' RightToLeft searches backward from tempIndex for the last line break before the
			' match. Together with the cut above, only the line holding the match is kept.
			If Reg8.IsMatch(ReturnText, tempIndex) Then
				lastLineBreak = Reg8.Match(ReturnText, tempIndex).Index
			End If

			If lastLineBreak > -1 Then
				ReturnText = ReturnText.Substring(lastLineBreak + Reg8.Match(ReturnText, tempIndex).Length )
			End If

			' Empty text and duplicates already in resultList are skipped. The function returns
			' True only when this call added an entry.
			If Not String.IsNullOrEmpty(ReturnText) AndAlso Not resultList.Contains(ReturnText) Then
				resultList.Add(ReturnText)
				TextAdded = True
			End If

		End If
		
		Return TextAdded
	End Function

#End Region

#Region "Functions for Radibutton list and dropdown lists"

#End Region

	Public Overridable Sub Validate()
	End Sub

	Public Overridable Sub Delete()

		' A record that was never saved has no stored row to delete. RecordUniqueId must hold an
		' XML key for the call below.
		If Me.IsNewRecord() Then
			Return
		End If

		Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
		BaseDepartmentsTable.DeleteRecord(pkValue)

	End Sub

	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
		Try
			' Reload and rebind run inside one transaction. EndTransaction in Finally runs even
			' when loading fails.
			DbUtils.StartTransaction()
			Me.RegisterPostback()
			' Data is not reloaded when the page already has an error, so the user's entries and
			' the message stay visible.
			If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
				' Re-load the data and update the web page if necessary.
				Me.LoadData()
				Me.DataBind()
			End If
		Catch ex As Exception
			' Exceptions are shown to the user as a script alert instead of ending the request.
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
		' IsNewRecord and CheckSum round-trip through ViewState as strings. Boolean.Parse reads
		' back the "True" or "False" text written by SaveViewState.
		Dim isNewRecordStr As String = CType(ViewState("IsNewRecord"), String)
		If Not isNewRecordStr Is Nothing AndAlso isNewRecordStr.Trim <> "" Then
			Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
		End If
		Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
		If Not checkSumValue Is Nothing AndAlso checkSumValue.Trim <> "" Then
			Me.CheckSum = checkSumValue
		End If
	End Sub

	Protected Overrides Function SaveViewState() As Object
		ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
		ViewState("CheckSum") = Me.CheckSum
		Return MyBase.SaveViewState()
	End Function

	Public Overridable Sub SetCancelButton()
	End Sub

	Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		Dim shouldRedirect As Boolean = True
		Dim target As String = ""
		Try
			' In VB, a Nothing string equals "", so a missing "target" parameter leads to a
			' redirect. Any value closes the popup by script instead.
			If Me.Page.Request("target") <> "" Then
				shouldRedirect = False
				ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
			End If
		Catch ex As Exception
			shouldRedirect = False
			Me.Page.ErrorOnPage = True
			MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
		End Try
		If shouldRedirect Then
			' Control values are saved to session before the redirect back, so the previous page
			' can restore them.
			Me.Page.ShouldSaveControlsToSession = True
			Me.Page.RedirectBack()
		End If
	End Sub

	Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
	End Sub

	Protected Overridable Sub Name_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
	End Sub

#Region "Container for all the controls"

	Public Overridable Property PreviousUIData() As Hashtable
		Get
			Return _PreviousUIData
		End Get		
		Set(Value As Hashtable)
			_PreviousUIData = Value
		End Set
	End Property

	Public Property RecordUniqueId() As String
		Get
			' Kept in ViewState so the key survives postbacks. LoadData uses it before it reads
			' the query string.
			Return CType(ViewState("BaseDepartmentsRecordControl_Rec"), String)
		End Get
		Set
			ViewState("BaseDepartmentsRecordControl_Rec") = Value
		End Set
	End Property

	Public Shadows Property DataSource() As DepartmentsRecord
		Get
			' The base field holds any record type. A record that is not a DepartmentsRecord makes
			' this cast throw.
			Return CType(Me._DataSource, DepartmentsRecord)
		End Get
		Set
			Me._DataSource = Value
		End Set
	End Property

	' Although this control can probably compute it's checksum, setting it as a private _checkSum variable in order to save computation.
	Private _checkSum As String 
	Public Overridable Property CheckSum() As String 
		Get
		   Return _checkSum
		End Get
		Set
			_checkSum = Value
		End Set
	End Property
	Private _TotalPages As Integer

     Public Property TotalPages() As Integer
         Get
             Return _TotalPages
         End Get
         Set
             _TotalPages = Value
         End Set
     End Property
  
	Private _PageIndex As Integer
	Public Property PageIndex() As Integer
         Get
             Return _PageIndex
         End Get
         Set
             _PageIndex = Value
         End Set
     End Property
  
	Private _PageSize As Integer
	Public Property PageSize() As Integer
         Get
             Return _PageSize
         End Get
         Set
             _PageSize = Value
         End Set
     End Property
  
	Private _TotalRecords As Integer

	Public Property TotalRecords() As Integer
         Get
             Return _TotalRecords
         End Get
		 Set(Value As Integer)
			' VB "/" divides as floating point, so 45 records with PageSize 10 give Ceiling(4.5) =
			' 5 pages. Set PageSize first; at 0, TotalPages is left unchanged.
			If PageSize > 0 Then TotalPages = CInt(Math.Ceiling(Value / PageSize))
             _TotalRecords = Value
         End Set
     End Property
	Private _DisplayLastPage As Boolean

	Public Property DisplayLastPage() As Boolean
         Get
             Return _DisplayLastPage
         End Get
         Set
             _DisplayLastPage = Value
         End Set
     End Property
 

#Region "Shadow Properties"
	
	Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
		Get
			' Each access searches the control tree again, because nothing is cached. Keep the
			' result in a local when it is used repeatedly.
			Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
		End Get
	End Property
	Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	Public ReadOnly Property Name() As System.Web.UI.WebControls.TextBox
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.TextBox)
		End Get
	End Property
	Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
		End Get
	End Property
	Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
		Get
			Return CType(MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
#End Region

#End Region

#Region "Helper Properties"
	''' <summary>
	''' This shadows Page with the application page type, so Encrypt, Decrypt and GetResourceValue
	''' are reachable without casts.
	''' </summary>
	Public Overloads ReadOnly Property [Page]() As BaseApplicationPage
		Get
			Return CType(MyBase.Page,  BaseApplicationPage)
		End Get
	End Property

	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
		Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
	End Function

	Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
		Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
	End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String

        'check if url contains any formula
        Dim rec As DepartmentsRecord = Nothing
        ' Any failure in GetRecord is swallowed here. It only matters below, when the URL holds a
        ' formula.
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        ' A missing record is an error only when the URL holds a "{" placeholder. Plain URLs are
        ' evaluated with rec set to Nothing.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String

        'check if url contains any formula
        Dim rec As DepartmentsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

	''' <summary>
	''' A loaded record is returned first. Otherwise the record is fetched by RecordUniqueId, and
	''' with neither available this throws.
	''' </summary>
	Public Overridable Function GetRecord() As DepartmentsRecord
		
		If Not Me.DataSource Is Nothing Then
			Return Me.DataSource
		End If
		
		If Not Me.RecordUniqueId Is Nothing Then
			Return BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
		End If
		
		Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
	End Function

#End Region


End Class

#End Region

End Namespace
