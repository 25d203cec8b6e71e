' Shows one user-role record. It finds the record from the "UserRole" query-string key, or from an
' id kept in ViewState, and binds its role and user values as links. Those links, and an edit
' button, redirect to other pages after the tokens in their URLs are filled in from this record.
' Control flows LoadData then DataBind, and PreRender repeats both inside a transaction when
' SaveData has set DataChanged or ResetData. RecordUniqueId, IsNewRecord and CheckSum carry state
' between postbacks through ViewState. The class also has formula-evaluation helpers and a
' type-ahead suggestion formatter.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_UserRole

''' <summary>
''' Every child control is reached through a recursive lookup by ID on each access, so the markup
''' must contain controls with the IDs used in the shortcut properties at the end of the class.
''' </summary>
Public Class BaseUserRoleRecordControl
        Inherits BaseApplicationRecordControl

#Region "Event Handlers"

	''' <summary>
	''' Left empty so that subclasses can override it. Handler wiring is done in Control_Load
	''' instead.
	''' </summary>
	Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

	''' <summary>
	''' Handlers added with AddHandler do not survive between requests, so they are attached again
	''' on every Load. Without this, click postbacks from these controls would not reach the *_Click
	''' methods.
	''' </summary>
	Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		  
		AddHandler DialogEditButton.Click, AddressOf DialogEditButton_Click 
		  
		AddHandler RoleID.Click, AddressOf RoleID_Click 
		  
		AddHandler UserId0.Click, AddressOf UserId0_Click 
    End Sub

 #End Region
 
#Region "Helper Properties"
	
	''' <summary>
	''' Binds to whichever EvaluateFormula overload matches the delegate's signature, so the data
	''' layer can call back into this control to evaluate formulas.
	''' </summary>
	Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)
	
	Public Overridable Property PreviousUIData As Hashtable = New Hashtable()
	

	''' <summary>
    '''  Retreive the record id from the ViewState
    ''' </summary> 
    Public Property RecordUniqueId() As String
        Get
            ' Returns Nothing until an id is stored, because converting a missing ViewState entry
            ' to String gives Nothing. LoadData uses that to choose its query path.
            Return CType(ViewState("BaseUserRoleRecordControl_Rec"), String)
        End Get

        Set(ByVal value As String)
            ViewState("BaseUserRoleRecordControl_Rec") = value
        End Set
    End Property
		
	''' <summary>
	''' Gives a typed view over the base class's _DataSource. If that field holds any other record
	''' type, the cast in the getter throws.
	''' </summary>
	Public Shadows Property DataSource() As UserRoleRecord
		Get
			Return CType(Me._DataSource,UserRoleRecord)
		End Get
		Set(ByVal value As UserRoleRecord)
			Me._DataSource = value
		End Set
	End Property
	
	
	#Region "Checksum functionality"

    ''' <summary>
    ''' Kept across postbacks by SaveViewState and LoadViewState, in the "CheckSum" entry.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property
    Private _checkSum As String

    #End Region
	
#End Region

#Region "Methods"
	
	''' <summary>
	''' Fills DataSource in one of two ways. If an id is known from an earlier DataBind, it fetches
	''' the record directly. If not, it builds a filter from the query string and takes the first
	''' match. It also shows or hides the record panel, and SaveData later reads that visibility to
	''' decide whether to save.
	''' </summary>
	Public Overridable Sub LoadData()
		
		' An id made only of whitespace counts as absent, so the query-string path is used.
		If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
			
			' Load primary record
			Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
	
		
		Else
			Dim recordPanel As Panel
			' CreateWhereClause throws when the "UserRole" parameter is missing or blank, so a
			' page opened without it fails here, not with an empty panel.
			Dim wc As BaseClasses.Data.WhereClause = Me.CreateWhereClause()
				
			recordPanel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), Panel)
			If Not (recordPanel Is Nothing) Then
				' The panel is made visible first and hidden again only on the no-query and no-row
				' paths below. A successful load therefore always leaves it visible.
				recordPanel.Visible = True
			End If
			
			' When there is no query to run, the control binds an unsaved empty record. DataBind
			' then sees IsCreated as False and keeps IsNewRecord True.
			If wc Is Nothing OrElse Not wc.RunQuery Then
				
				Me.DataSource = New UserRoleRecord()
				
				If recordPanel IsNot Nothing Then
					recordPanel.Visible = False
				End If
				
				Return
			Else
				' Get the matching records
				Dim recList As UserRoleRecord() = UserRoleTable.GetRecords(wc, Nothing, 0, 2)
				' Only two rows are requested, at page 0, and only the first is used. With zero
				' rows, RunQuery is switched off, the panel is hidden and DataSource is left as it
				' was.
				If recList.Length = 0 Then 
					wc.RunQuery = False
					If recordPanel IsNot Nothing Then
						recordPanel.Visible = False
					End If
					
					Return
				Else
					' Load data
					Me.DataSource = UserRoleTable.GetRecord(recList(0).GetID.ToXmlString(), True)
				End If
			End If
		End If
			
	End Sub

	''' <summary>
	''' Binds the loaded record to the UI. Each Set* method runs only if DataSource is not Nothing,
	''' and RecordUniqueId is refreshed from the record's key so that later postbacks load by id.
	''' </summary>
	Public Overrides Sub DataBind()
		
		' The DataBind method binds the user interface controls to the
		' values from the database record.
		
        MyBase.DataBind()

		' Session-held control values are cleared before the fields are set from the record.
		Me.ClearControlsFromSession()      

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        ' Call the Set methods for each controls on the panel
        
		Me.SetRoleID()
        Me.SetRoleIDLabel()    
		Me.SetUserId0()
        Me.SetUserIDLabel()    
        Me.SetDialogEditButton()    
        
       ' A record counts as new unless the data layer reports it as created. This flag is what
       ' makes Delete act or skip.
       Me.IsNewRecord = True

        If DataSource.IsCreated Then
            
            Me.IsNewRecord = False
            
            ' The key is stored in its XML form, which is the same form that LoadData, GetRecord
            ' and Delete pass to UserRoleTable.
            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
            
        End If
		
		
		Dim isSaveVisible As Boolean = False
		
		
    End Sub
	
	
	  
    ''' <summary>
    ''' Builds the role link text. If the column is an expandable foreign key marked for display-as,
    ''' the related record's display text is looked up. When that lookup returns Nothing, the
    ''' column's own formatted value is used. Otherwise the raw value's ToString is used.
    ''' </summary>
    Public Overridable Sub SetRoleID()
    
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.RoleIDSpecified Then
            
            
			Dim tempStr As String = ""
			Dim IsExpandableFK As Boolean = Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.UserRoleTable.RoleID)
			If IsExpandableFK AndAlso Business.UserRoleTable.RoleID.IsApplyDisplayAs Then 
				tempStr = Business.UserRoleTable.GetDFKA(Me.DataSource.RoleID.ToString(), Business.UserRoleTable.RoleID, Nothing)
				If tempStr Is Nothing Then
					tempStr = Me.DataSource.Format(Business.UserRoleTable.RoleID)
				End If
			Else
				tempStr = Me.DataSource.RoleID.ToString()
			End If
			
			
            ' LinkButton renders Text as HTML, so the value is encoded here. The tooltip only
            ' drops the "<wbr/>" word-break markers from the text.
            Me.RoleID.Text = HttpUtility.HtmlEncode(tempStr)
            Me.RoleID.ToolTip = "Go to " & tempStr.Replace("<wbr/>", "")
        Else
            ' With no record, or with the role column unset, the link shows the column's formatted
            ' default value.
            Me.RoleID.Text = Business.UserRoleTable.RoleID.Format(Business.UserRoleTable.RoleID.DefaultValue)
        End If
            
    End Sub
 
    ''' <summary>
    ''' Works the same way as SetRoleID, but for the user column and the UserId0 link.
    ''' </summary>
    Public Overridable Sub SetUserId0()
    
        If Me.DataSource IsNot Nothing AndAlso Me.DataSource.UserId0Specified Then
            
            
			Dim tempStr As String = ""
			Dim IsExpandableFK As Boolean = Business.UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.UserRoleTable.UserId0)
			If IsExpandableFK AndAlso Business.UserRoleTable.UserId0.IsApplyDisplayAs Then 
				tempStr = Business.UserRoleTable.GetDFKA(Me.DataSource.UserId0.ToString(), Business.UserRoleTable.UserId0, Nothing)
				If tempStr Is Nothing Then
					tempStr = Me.DataSource.Format(Business.UserRoleTable.UserId0)
				End If
			Else
				tempStr = Me.DataSource.UserId0.ToString()
			End If
			
			
            Me.UserId0.Text = HttpUtility.HtmlEncode(tempStr)
            Me.UserId0.ToolTip = "Go to " & tempStr.Replace("<wbr/>", "")
        Else
            Me.UserId0.Text = Business.UserRoleTable.UserId0.Format(Business.UserRoleTable.UserId0.DefaultValue)
        End If
            
    End Sub

    ''' <summary>
    ''' This is an empty hook called from DataBind. Override it to set the label's text.
    ''' </summary>
    Public Overridable Sub SetRoleIDLabel()

    End Sub
    
    Public Overridable Sub SetUserIDLabel()

    End Sub

	''' <summary>
	''' This is an empty hook for subclasses. Nothing in this class calls it.
	''' </summary>
	Public Overridable Sub ResetControl()

    
    End Sub

 ' ---- EvaluateXXXX Methods Start ----
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
		ByVal format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String

        ' A new evaluator is created when the caller passes none. Callers that pass their own can
        ' reuse it across calls.
        If e Is Nothing Then
            e = New FormulaEvaluator()
        End If

        ' The variables are cleared first so that values from an earlier evaluation on a reused
        ' evaluator do not leak into this one.
        e.Variables.Clear()
        
        If Not variables Is Nothing Then
            Dim lvDict As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
            While lvDict.MoveNext()
                e.Variables.Add(lvDict.Current.Key, lvDict.Current.Value)
            End While
        End If
        
        ' Formulas that reference fields read this control's record unless the caller names
        ' another one.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        			
		Dim value As Object = e.Evaluate(formula)
        ' A Nothing result becomes an empty string, so callers never receive Nothing.
        If value Is Nothing Then
            Return ""
        End If
        
        ' The format is applied only when it is given and the formula does not already call
        ' Format(. For example, formula "Format(x, ...)" with format "c" returns value.ToString()
        ' and is not formatted a second time.
        If (Not String.IsNullOrEmpty(format)) Then
            ' Only Format if there is no 'Format' function in the formula text
            If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If
        Return value.ToString()

    End Function

    ''' <summary>
    ''' Each shorter overload fills in defaults and forwards to the six-argument version: no format
    ''' or variables, includeDS True, and a fresh evaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
		ByVal format As String, variables As IDictionary(Of String, Object), includeDS As Boolean) As String

		Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
		ByVal format As String, variables As IDictionary(Of String, Object)) As String

		Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
		ByVal format As String) As String

		Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

	''' <summary>
	''' The format is passed as Nothing, so the result is the value's plain ToString even when a
	''' caller-supplied evaluator is reused.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, 
		ByVal variables As IDictionary(Of String, Object),e As FormulaEvaluator) As String
		
		Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		
		Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function
	
	
    Public Overridable Function EvaluateFormula(ByVal formula As String, includeDS As Boolean) As String

        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function
	
	
	

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String

        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ' ---- EvaluateXXXX Methods End ----
    
    Public Overridable Sub RegisterPostback()
    
    End Sub
	
	''' <summary>
	''' Steps 1 to 5 must run in this order. LoadData both fills the record that GetUIData writes
	''' into and sets the panel visibility that step 2 checks. Skipping the reload would save a
	''' record with uninitialized fields that are not displayed.
	''' </summary>
	Public Overridable Sub SaveData()

		' Step 1: Load the existing record from the database. Since we save the entire record, this ensures 
		' that fields that are not displayed are also properly initialized.
		Me.LoadData()

		' Step 2: Check if the Panel control that contains the record is visible. If not, then skip steps 3 - 5.
		Dim tPanel As Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), Panel)
		' A hidden panel means LoadData found nothing to show, so there is nothing to save. A
		' panel that cannot be found does not block the save.
		If (Not IsNothing(tPanel)) AndAlso Not tPanel.Visible Then
			Exit Sub
		End If

		' Step 3:  perform control level validation 
		If IsNothing(Me.DataSource) Then
			'i.e. not loaded
			Exit Sub
		End If

		' Validate and GetUIData are empty hooks in this class. Unless a subclass overrides them,
		' the reloaded record is unchanged and no save happens.
		Me.Validate()

		' Step 4: Set the values in the record with data from UI controls
		Me.GetUIData()

		' Step 5: Save the record

		' commit changes, if any
		If Me.DataSource.IsAnyValueChanged Then
			' Save runs only if some field value actually changed, so an unchanged form causes no
			' database write.
			Me.DataSource.Save()
			
		End If


		' These flags make PreRender reload and rebind the control, so the UI shows what was
		' saved.
		Me.DataChanged = True
		Me.ResetData = True

	End Sub

	''' <summary>
	''' Copies UI values into DataSource field by field. Both getters are empty here, so a subclass
	''' that adds editable fields must override them.
	''' </summary>
	Public Overridable Sub GetUIData()
    
    		
		Me.GetRoleID()
        Me.GetUserId0()
    End Sub
  
	Public Overridable Sub GetRoleID()
    
    End Sub

    Public Overridable Sub GetUserId0()
    
    End Sub

	''
	'' Return the filter clause based on querystring on page
	''
	Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
		
		' Builds the filter from the decrypted "UserRole" query-string value and records that
		' value in Session as well.
		Dim hasFilters As Boolean = False
		' InnerFilter belongs to the shared table instance and is cleared before building, so a
		' filter left by earlier code does not narrow this lookup.
		UserRoleTable.Instance.InnerFilter = Nothing
		Dim recId As String
		Dim wc As WhereClause = New WhereClause()

        recId = Me.Page.Decrypt(Me.Page.Request.QueryString("UserRole"))
		If recId Is Nothing OrElse recId.Trim = "" Then
			Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "UserRole"))
		End If

		'save the current url query string for future 
		HttpContext.Current.Session("QueryString in Show-UserRole") = recId

                
        
        ' The parameter can be an XML-serialized key or a bare value. In both cases the value is
        ' compared for equality with UserId0.
        If KeyValue.IsXmlKey(recId) Then
			Dim pkValue As KeyValue = KeyValue.XmlToKey(recId)
			
			' UserId0 is the table's whole key (one role a user), so the filter on it matches one row.
			wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(UserRoleTable.UserId0))
				
		Else
            
			' it is fk it not a PK
			wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, recId)
					
		End If
           
		' The clause returned always holds exactly one condition, so LoadData's RunQuery check
		' decides whether it runs.
		Return wc
	End Function 
    
    ''' <summary>
    ''' Clears the shared InnerFilter and returns a WhereClause with no conditions, so every search
    ''' argument is ignored.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

		UserRoleTable.Instance.InnerFilter = Nothing
		Dim providerName As String
		Dim insertAndCond As Boolean
		Dim wc As WhereClause = New WhereClause()

		insertAndCond = False
		
		providerName = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
		
		Return wc
    End Function
    
    ''' <summary>
    ''' Forwards with stripHTML False, so any HTML in the prefix and item is matched as-is.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        Return Me.FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    
    ''' <summary>
    ''' Decides whether resultItem matches prefixText under the given search mode. If it does, it
    ''' cuts a display window of about columnLength characters according to the display mode, trims
    ''' the window to the line that holds the match, and adds it to resultList. It returns True only
    ''' when a new entry was added.
    ''' </summary>
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

        If (stripHTML) Then
            ' When stripHTML is True, both strings are reduced to plain text before any index is
            ' computed, so indexes refer to the text the user sees.
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' This is a case-insensitive search under the current culture. It gives 0 for a match at
        ' the start and -1 when there is no match.
        Dim indexOfPrefix As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim formattedString As String = ""
        Dim anyWordMatched As Boolean = False
        Dim matched As Boolean = False
        'If "Words Starting with search string" selected and matching prefix text is not in start then find a word with starting prefix string match. 
        If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And indexOfPrefix <> 0) Then
            ' AutoTypeAheadWordSeparators is read as regex syntax. prefixText is escaped, so it
            ' is read as literal text.
            Dim whiteSpacedTermMatch As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

            ' The match begins at the separator, not at the prefix, so indexOfPrefix points one
            ' separator before the word.
            If whiteSpacedTermMatch.IsMatch(resultItem) Then

                indexOfPrefix = whiteSpacedTermMatch.Match(resultItem).Index
                anyWordMatched = True
            End If
            ' If the character there is not a space, the \S* pattern moves the start back over the
            ' whole token. For example, with item "foo-bar", separator "-" and prefix "bar", the
            ' first pattern matches at 3 and this one matches at 0.
            If indexOfPrefix >= 0 AndAlso resultItem(indexOfPrefix).ToString() <> " " Then

                Dim termMatch As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                If termMatch.IsMatch(resultItem) Then
                    indexOfPrefix = termMatch.Match(resultItem).Index
                    anyWordMatched = True
                End If
            End If
        End If

        Dim eolIndex As Integer
        Dim bolIndex As Integer
        Dim formatedStringPrefix As Integer
        ' In words-starting mode, a match only in the middle of a word fails this test, and the
        ' method returns False without adding anything.
        If (indexOfPrefix = 0 Or anyWordMatched Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                ' In anywhere mode, the \S* pattern moves the start back to the beginning of the
                ' word that contains the match.
                Dim termMatch As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                    If (termMatch.IsMatch(resultItem)) Then
                        indexOfPrefix = termMatch.Match(resultItem).Index
                        anyWordMatched = True
                    End If
                End If
                ' If the text from the match to the end fits, the whole tail is used. For example,
                ' an item of length 30 with the match at 5 and columnLength 40 gives Substring(5).
                If (Len(resultItem) - indexOfPrefix <= columnLength) Then
                    If (indexOfPrefix = 0) Then
                        formattedString = resultItem
                    Else
                        formattedString = resultItem.Substring(indexOfPrefix)
                    End If
                Else
                    ' Longer text is cut to columnLength characters forward from the match,
                    ' snapped to whole words.
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix, indexOfPrefix + columnLength, StringUtils.Direction.Forward)
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' CInt rounds halves to the even number, so a columnLength of 25 gives 12, not 13.
                Dim halfColumnLength As Integer = CInt(columnLength / 2)
                ' An item that fits in columnLength is shown whole, wherever the match falls.
                If (Len(resultItem) <= columnLength) Then
                    formattedString = resultItem
                ElseIf indexOfPrefix + Len(prefixText) >= (Len(resultItem) - 1) OrElse Len(resultItem) - indexOfPrefix < halfColumnLength Then
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                Else
                    ' A match within the first half-window takes the first columnLength
                    ' characters. Any other match is centered, starting halfColumnLength before
                    ' it.
                    If indexOfPrefix <= halfColumnLength Then
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                    Else
                        formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - halfColumnLength, indexOfPrefix - halfColumnLength + columnLength, StringUtils.Direction.Both)
                    End If
                End If
            ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim spaceMatch As New Regex("\s", RegexOptions.IgnoreCase)
                ' The search starts after the matched text, so the cut falls at the first
                ' whitespace after the match. Example: "Senior Java
                ' Developer" at index 7 ends at 11, giving "Senior Java".
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfPrefix, 0), StringComparison.CurrentCultureIgnoreCase)
                ' When the prefix is not found from indexOfPrefix on, the search for whitespace
                ' starts one character past indexOfPrefix.
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfPrefix + 1) Else endOfMatch = indexOfPrefix + 1
                If spaceMatch.IsMatch(resultItem, endOfMatch) Then
                    indexOfPrefix = spaceMatch.Match(resultItem, endOfMatch).Index
                Else
                    ' With no whitespace after the match, the window runs to the end of the item.
                    indexOfPrefix = resultItem.Length
                End If
                If indexOfPrefix > Len(resultItem) Then
                    indexOfPrefix = Len(resultItem)
                End If
                ' If the end position fits within columnLength, the item is shown from its start.
                ' Otherwise the last columnLength characters before that point are used.
                If indexOfPrefix <= columnLength Then
                    formattedString = resultItem.Substring(0, indexOfPrefix)
                Else
                    formattedString = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefix - columnLength, indexOfPrefix, StringUtils.Direction.Backward)
                End If

            End If
            ' The prefix must still appear in the cut window. If it does not, the item is not
            ' offered as a suggestion.
            formatedStringPrefix = formattedString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            If formatedStringPrefix < 0 Then
                Return False
            End If

            'Check for \n\r before or after the matched string. If present display the match only till the previous or next line.
            'Check for the new line after the match text. In resultItem string replace match text with empty string. 
            'The match text starts in resultItem with the location eolIndex till the end of matched text.
            Dim afterNewLine As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            ' The search forward from the match start cuts the window at the first line break
            ' after the match.
            eolIndex = -1
            If (afterNewLine.IsMatch(formattedString, formatedStringPrefix)) Then
                eolIndex = afterNewLine.Match(formattedString, formatedStringPrefix).Index

            End If

            If eolIndex > -1 Then
                formattedString = formattedString.Substring(0, eolIndex)
            End If
            'Check for the new line before the match text. In resultItem string replace match text with empty string(findMatchText). 
            'The match text ends in resultItem with the location bolIndex.
            Dim beforeNewLine As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            ' Searching right to left from formatedStringPrefix finds the nearest line break
            ' before the match. That index is still valid because the earlier cut only removed
            ' text after the match. For example, "Line1" + LF + "Java dev" with prefix "Java"
            ' becomes "Java dev".
            bolIndex = -1
            If (beforeNewLine.IsMatch(formattedString, formatedStringPrefix)) Then
                bolIndex = beforeNewLine.Match(formattedString, formatedStringPrefix).Index
            End If
            If bolIndex > -1 Then
                formattedString = formattedString.Substring(bolIndex + beforeNewLine.Match(formattedString, formatedStringPrefix).Length)
            End If

            ' Empty windows and duplicates are not added, and a duplicate makes the method return
            ' False.
            If Not String.IsNullOrEmpty(formattedString) Then
                If Not resultList.Contains(formattedString) Then
                    resultList.Add(formattedString)
                    matched = True
                End If
            End If
        End If
        Return matched
    End Function

    ''' <summary>
    ''' This is an empty hook called by SaveData before UI values are copied. A subclass can throw
    ''' here to stop the save.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub
	
    ''' <summary>
    ''' Deletes by the key kept in RecordUniqueId. Records that DataBind marked as new are skipped.
    ''' </summary>
    Public Overridable Sub Delete()
    
        ' If this is not a new record, then delete the record and all dependent records.
		If Not Me.IsNewRecord Then 
			
			' Retrieve primary record based on Primary Key value
			Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)
			
	        UserRoleTable.DeleteRecord(pkValue)
	        
		End If
		
    End Sub
 
 #End Region
 
#Region "Event Handlers"

	''' <summary>
	''' Runs inside a transaction that the Finally block always ends.
	''' </summary>
	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
		
		' The PreRender event occurs just before the output is rendered.  By handling this event, pages and controls 
		' can perform any updates before the output is rendered.
		
		Try 
			DbUtils.StartTransaction
	                        
	        ' The reload is skipped after an error and on a page refresh, so error messages and a
	        ' repeated post do not cause a rebind over the displayed state.
	        If Me.Page.ErrorOnPage = False AndAlso (Me.Page.IsPageRefresh = False AndAlso (Me.DataChanged = True OrElse Me.ResetData = True)) Then
	            ' Re-load the data from the database since the database data may have 
	            ' changed since the last page load.
	            Me.LoadData()
	            
	            ' Re-databind to refresh the UI
	            Me.DataBind()
	        End If

		
			
			' This is an empty hook in this class, and it runs on every PreRender whether or not
			' the data was reloaded.
			Me.RegisterPostback()
			
		
		Catch ex As Exception
			' Any failure during reload or binding is shown to the user as a script alert and is
			' not rethrown.
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction()
	    End Try

	End Sub

	Protected Overrides Sub SaveControlsToSession()

	    MyBase.SaveControlsToSession()
  
	End Sub
    
    ''' <summary>
    ''' Called at the start of DataBind, so session-held values never override freshly bound record
    ''' values.
    ''' </summary>
    Protected Overrides Sub ClearControlsFromSession()

		MyBase.ClearControlsFromSession()
  
	End Sub
	
	''' <summary>
	''' Restores the flags that SaveViewState writes. A missing or blank entry leaves the current
	''' value. Boolean.Parse accepts the "True"/"False" text produced by ToString.
	''' </summary>
	Protected Overrides Sub LoadViewState(savedState As Object) 
		MyBase.LoadViewState(savedState)
        
		Dim newRecordFlag As String = CType(ViewState("IsNewRecord"), String)
		If ((Not newRecordFlag Is Nothing) AndAlso (newRecordFlag.Trim <> "")) Then
			Me.IsNewRecord = Boolean.Parse(newRecordFlag)
		End If
		Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
		If ((Not myCheckSum Is Nothing) AndAlso (myCheckSum.Trim <> "")) Then
			Me.CheckSum = myCheckSum
		End If
	End Sub

	''' <summary>
	''' The entries must be written before the base SaveViewState runs. Otherwise they would not be
	''' part of the state that is serialized.
	''' </summary>
	Protected Overrides Function SaveViewState() As Object
		ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
		ViewState("CheckSum") = Me.CheckSum
		Return MyBase.SaveViewState()
	End Function
	
					
	#Region "Section for DialogEditButton control"

	
	
    ''' <summary>
    ''' This is an empty hook called from DataBind for button-specific setup.
    ''' </summary>
    Public Overridable Sub SetDialogEditButton() 
    
	End Sub 
    
    
    ''' <summary>
    ''' Redirects to the edit page after the {PK} token is replaced with this record's key. If
    ''' expanding the tokens fails, the transaction is rolled back, the page is flagged with an
    ''' error, an alert is shown and no redirect happens.
    ''' </summary>
    Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

    
		
        Dim shouldRedirect As Boolean = True
        Dim url As String = "../UserRole/Edit-UserRole.aspx?UserRole={PK}"
        ' When the RedirectStyle request value is missing, VB compares Nothing as equal to "", so
        ' nothing is appended.
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        
		Dim retUrl As String = ""

		Try 
			DbUtils.StartTransaction
			' Control-level tokens are expanded before page-level ones, so the record's values are
			' filled in first.
			url = Me.ModifyRedirectUrl(url, "", True)
			url = Me.Page.ModifyRedirectUrl(url, "", True)
		Catch ex As Exception
			Me.Page.RollBackTransaction(sender)
			shouldRedirect = False
			Me.Page.ErrorOnPage = True
			
          		
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try

		If Not shouldRedirect Then
			Return
		End If

		Me.Page.ShouldSaveControlsToSession = True
		' Response.Redirect with a single argument ends the current response, so no code after it
		' in this request runs.
		Me.Page.Response.Redirect(url) 
    End Sub
		
	#End Region
	
  
	#Region "Section for RoleID control"

	
    ''' <summary>
    ''' Works the same way as DialogEditButton_Click, but goes to the role page, with a foreign-key
    ''' token resolved from this record.
    ''' </summary>
    Public Overridable Sub RoleID_Click(ByVal sender As Object, ByVal args As EventArgs)

		
        Dim shouldRedirect As Boolean = True
        Dim url As String = "../Role/Show-Role.aspx?Role={UserRoleRecordControl:FK:RoleUserRole}"
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        
		Dim retUrl As String = ""

		Try 
			DbUtils.StartTransaction
			url = Me.ModifyRedirectUrl(url, "", True)
			url = Me.Page.ModifyRedirectUrl(url, "", True)
		Catch ex As Exception
			Me.Page.RollBackTransaction(sender)
			shouldRedirect = False
			Me.Page.ErrorOnPage = True
			
          		
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try

		If Not shouldRedirect Then
			Return
		End If

		Me.Page.ShouldSaveControlsToSession = True
		Me.Page.Response.Redirect(url) 
    End Sub
		
		
	#End Region
	
  
	#Region "Section for UserId0 control"

	
    ''' <summary>
    ''' Works the same way as RoleID_Click, but goes to the user page through the user foreign-key
    ''' token.
    ''' </summary>
    Public Overridable Sub UserId0_Click(ByVal sender As Object, ByVal args As EventArgs)

		
        Dim shouldRedirect As Boolean = True
        Dim url As String = "../User/Show-User.aspx?User={UserRoleRecordControl:FK:UserUserRole}"
        If Me.Page.Request("RedirectStyle") <> "" Then
			url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
		End If
        
		Dim retUrl As String = ""

		Try 
			DbUtils.StartTransaction
			url = Me.ModifyRedirectUrl(url, "", True)
			url = Me.Page.ModifyRedirectUrl(url, "", True)
		Catch ex As Exception
			Me.Page.RollBackTransaction(sender)
			shouldRedirect = False
			Me.Page.ErrorOnPage = True
			
          		
			BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try

		If Not shouldRedirect Then
			Return
		End If

		Me.Page.ShouldSaveControlsToSession = True
		Me.Page.Response.Redirect(url) 
    End Sub
		
		
	#End Region
	
  
	''
	'' Creates a link to this page with filter for the current record
	''
	''
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
       ' Passes Me so that the page fills in the {...} tokens from this control's record.
       Return Me.Page.EvaluateExpressions(url,arg,bEncrypt, Me)
    End Function
			
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
       Return Me.Page.EvaluateExpressions(url,arg,bEncrypt, Me, includeSession)
    End Function
          
    ''' <summary>
	''' Prepare a url with the specified argument value. This method looks for expressions {xxxx} within the
	''' url and replaces the expression with actual values.
	''' </summary>
	''' <param name="url">The input url with expression parameters in { }.</param>
	''' <param name="arg">The parameter arg could be used to specify additional info related to URLs which
	'''  	are not defined in the relationships.</param>
	''' <returns>The URL string with tokens replaced with values.</returns>
	Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
	    
		' Any failure to get the record is ignored here, so a URL without tokens can still be
		' returned with no record loaded.
		Dim rec As UserRoleRecord = Nothing
		
		Try
			rec = Me.GetRecord
        Catch ex As Exception
        End Try
        
        ' The record is required only when the URL contains "{". For example, "../x.aspx" passes
        ' with rec Nothing, but "../x.aspx?a={PK}" throws.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			
		End If			
		
		
    	Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overloads Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
	    
		Dim rec As UserRoleRecord = Nothing
		
		Try
			rec = Me.GetRecord
        Catch ex As Exception
        End Try
        
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
			' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
			
		End If			
		
		' Choosing the overload here determines whether session values take part in token
		' expansion.
		If includeSession Then
			Return EvaluateExpressions(url, arg, rec, bEncrypt)
		Else
			Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
		End If
    End Function
    
    ''' <summary>
    ''' Prefers the record already bound. If there is none, it fetches by RecordUniqueId. If neither
    ''' is available, it throws a localized error, so it never returns Nothing from a missing id.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRoleRecord
			
		If Not Me.DataSource Is Nothing Then			
			Return Me.DataSource			
		ElseIf Not Me.RecordUniqueId Is Nothing Then
			Return UserRoleTable.GetRecord(Me.RecordUniqueId, True)
		End If
		
		'Localization.
		Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    End Function

#End Region
  
#Region "Helper Functions"
    
    Public Overloads ReadOnly Property Page() As BaseApplicationPage
        Get
            ' The cast throws if the hosting page does not derive from BaseApplicationPage.
            Return CType(MyBase.Page,BaseApplicationPage)
        End Get
    End Property
    
    
#End Region

#Region "Properties"

    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set(ByVal v As Integer)
            _TotalPages = v
        End Set
    End Property

    Private _TotalPages As Integer


    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal v As Integer)
            _PageIndex = v
        End Set
    End Property

    Private _PageIndex As Integer


    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set(ByVal v As Integer)
            _PageSize = v
        End Set
    End Property

    Private _PageSize As Integer


    ''' <summary>
    ''' PageSize must be set before TotalRecords, or TotalPages is not updated. For example, 25
    ''' records with PageSize 10 give Ceiling(2.5) = 3 pages.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set(ByVal v As Integer)
            If Me.PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(v / Me.PageSize))
            End If
            _TotalRecords = v
        End Set
    End Property

    Private _TotalRecords As Integer


    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set(ByVal v As Boolean)
            _DisplayLastPage = v
        End Set
    End Property

    Private _DisplayLastPage As Boolean


#End Region ' Properties

#Region "Shortcut properties"

	''' <summary>
	''' Each shortcut runs a new recursive search and gives Nothing when the ID is absent. The cast
	''' throws if a control with that ID is of another type.
	''' </summary>
	Public ReadOnly Property DialogEditButton() As ImageButton
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), ImageButton)
		End Get
	End Property
	
	
	Public ReadOnly Property RoleID() As LinkButton
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), LinkButton)
		End Get
	End Property

	Public ReadOnly Property RoleIDLabel() As Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), Literal)
		End Get
	End Property
	
	Public ReadOnly Property Title() As Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), Literal)
		End Get
	End Property
	
	Public ReadOnly Property UserId0() As LinkButton
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), LinkButton)
		End Get
	End Property

	Public ReadOnly Property UserIDLabel() As Literal
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), Literal)
		End Get
	End Property
	
#End Region


End Class

End Namespace
