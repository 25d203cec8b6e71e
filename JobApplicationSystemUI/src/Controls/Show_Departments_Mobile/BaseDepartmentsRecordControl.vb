#Region "Imports statements"

' JAS Imports
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

' System Imports
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
#End Region
  

Namespace Controls.Show_Departments_Mobile


Public class BaseDepartmentsRecordControl
        Inherits BaseApplicationRecordControl

  Public Overridable Property PreviousUIData() As Hashtable
    Get
      Return _PreviousUIData
    End Get
    Set(ByVal value As Hashtable)
      _PreviousUIData = value
    End Set
  End Property

  Dim _PreviousUIData as Hashtable = New Hashtable

  Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
    Public property RecordUniqueId() As String
        Get
            return ViewState("BaseDepartmentsRecordControl_Rec")
        End Get
        Set(ByVal value As String)
            ViewState("BaseDepartmentsRecordControl_Rec") = value
        End Set
    End Property

  Public shadows property DataSource() As DepartmentsRecord
    Get
      Return CType(_DataSource, DepartmentsRecord)
    End Get
    Set(ByVal value As DepartmentsRecord)
      _DataSource = value
    End Set
  End Property

  Dim _checkSum As String
  Public Overridable Property CheckSum() As String
    Get
      Return _checkSum
    End Get
    Set(ByVal value As String)
      _checkSum = value
    End Set
  End Property

  Dim _TotalPages As Integer
  Public Property TotalPages() As Integer
    Get
      Return _TotalPages
    End Get
    Set(ByVal val As Integer)
      _TotalPages = val
    End Set
  End Property

  Dim _PageIndex As Integer
  Public Property PageIndex() As Integer
    Get
      Return _PageIndex
    End Get
    Set(ByVal val As Integer)
      _PageIndex = val
    End Set
  End Property

  Dim _PageSize As Integer
  Public Property PageSize() As Integer
    Get
      Return _PageSize
    End Get
    Set(ByVal val As Integer)
      _PageSize = val
    End Set
  End Property

  Dim _TotalRecords As Integer
  Public Property TotalRecords() As Integer
    Get
      Return _TotalRecords
    End Get
    Set(ByVal val As Integer)
      If Me.PageSize > 0 Then
        ' PageSize must be set before TotalRecords, or TotalPages is left unchanged. For example,
        ' 25 records with a page size of 10 give 3 pages. A page size of 0 leaves TotalPages as it
        ' was.
        Me.TotalPages = Math.Ceiling(val / Me.PageSize)
      End If
      _TotalRecords = val
    End Set
  End Property

  Dim _DisplayLastPage As Boolean
  Public Property DisplayLastPage() As Boolean 
    Get 
      Return _DisplayLastPage
    End Get 
    Set(ByVal value As Boolean) 
      _DisplayLastPage = value
    End Set 
  End Property

  Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
    Get
      ' Controls are found by ID, so these names must match the IDs in the markup.
      Return MiscUtils.FindControlRecursively(Me, "CancelButton")
    End Get
  End Property

  Public ReadOnly Property DeleteButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return MiscUtils.FindControlRecursively(Me, "DeleteButton")
    End Get
  End Property

  Public ReadOnly Property EditButton() As System.Web.UI.WebControls.ImageButton
    Get
      Return MiscUtils.FindControlRecursively(Me, "EditButton")
    End Get
  End Property

  Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
    Get
      Return MiscUtils.FindControlRecursively(Me, "Name")
    End Get
  End Property

  Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
    Get
      Return MiscUtils.FindControlRecursively(Me, "NameLabel")
    End Get
  End Property

  Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
    Get
      Return MiscUtils.FindControlRecursively(Me, "Photo")
    End Get
  End Property

  Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
    Get
      Return MiscUtils.FindControlRecursively(Me, "PhotoLabel")
    End Get
  End Property

  Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
    Get
      Return MiscUtils.FindControlRecursively(Me, "Title")
    End Get
  End Property


#Region "Event Handlers"

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    '' To customize, override this method in Departments-Mobile.
    ' Show confirm message on Click
    Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & (CType(Me.Page,BaseApplicationPage)).GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

    ' Setup the button event handlers
    AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
    AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
    AddHandler Me.EditButton.Click, AddressOf EditButton_Click

  End Sub

#End Region

#Region "Helper Properties"

  ''' <summary>
  ''' The cast throws if the control is hosted on a page that is not a BaseApplicationPage.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
    Get
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property
    
#End Region

#Region "Public Methods"

  ''' <summary>
  '''  This function loads the data from table
  ''' </summary>
  Public Overridable Sub LoadData()
        'Create a query that selects all child records restricted on Parent record. This should always run unless the current requests specify
        '   otherwise 
    If Not Me.RecordUniqueId is Nothing AndAlso _
               Me.RecordUniqueId.Trim <> "" Then
      
      '
      'If Key is present in Query String , Get a specific record from database
      Me.DataSource = BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)

      Return
    End If
    
    Dim wc As WhereClause = Me.CreateWhereClause()
    
    Dim recordPanel As Panel
        
    recordPanel = MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel")
    If recordPanel IsNot Nothing Then
      recordPanel.Visible = True
    End If
    
    ' With no query to run, an empty record is bound and the panel is hidden. SaveData then
    ' returns early because the panel is not visible.
    If wc Is Nothing OrElse wc.RunQuery = False Then
      Me.DataSource = New DepartmentsRecord()
      If recordPanel IsNot Nothing Then
        recordPanel.Visible = False
      End If
      'Initialize an empty record
      Return
    End If
    
    ' Fetches at most two rows and uses only the first. That record is then reloaded by its key.
    Dim recList() As DepartmentsRecord = BaseDepartmentsTable.GetRecords(wc, Nothing, 0, 2)
    
    If recList.Length = 0 Then
      ' Setting this as no rec is selected and label would say "No records match your selection"
      wc.RunQuery = False
      If recordPanel IsNot Nothing Then
        recordPanel.Visible = False
      End If
      Return
    End If
    
    Me.DataSource = BaseDepartmentsTable.GetRecord(recList(0).GetID.ToXmlString(), True)
  End Sub

  Public Overrides Sub DataBind()
        MyBase.DataBind()
        ClearControlsFromSession()
    
    ' Make sure that the DataSource is initialized.
    If Me.DataSource Is Nothing Then
      Return
    End If

    ' Setup the data on the UI.
    Me.SetName()
    Me.SetNameLabel()
    Me.SetPhoto()
    Me.SetPhotoLabel()
    Me.SetCancelButton()
    Me.SetDeleteButton()
    Me.SetEditButton()
        
         ' IsNewRecord stays True unless the record exists in the database. Delete does nothing
         ' while it is True.
         Me.IsNewRecord = True
    
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            
            If Me.DataSource.GetID IsNot Nothing Then
                ' Stores the key for later postbacks. Delete and GetRecord read it back from here.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
        
        
    ' Setup the detail table controls.
    ' Setup Child Table control(s) which have Pagination  
    Dim JobOpeningsTblCtl As JobApplicationSystem.UI.Controls.Show_Departments_Mobile.JobOpeningsTableControl
    Dim JobOpeningsTblCtlSrc As Boolean = False
    JobOpeningsTblCtl = MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsTableControl")
      
    ' The child table is reset only when the page is refreshed.
    If JobOpeningsTblCtlSrc OrElse Me.Page.IsPageRefresh Then
      ' If Tablecontrol has a datasource set for itself then do not bind it
      JobOpeningsTblCtl.ResetControl()
    End If
        
    'Call once at end to register any postbacks
    Me.Page.SetControl("JobOpeningsTableControl")

  End Sub

  Public Overridable Sub SetName()

    If Not Me.DataSource Is Nothing AndAlso Me.DataSource.NameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseDepartmentsTable.Name)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            If Not IsNothing(formattedValue) Then
                If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                    ' Inserts a <wbr/> break after every run of 11 non-space characters so long
                    ' words can wrap on narrow mobile screens. Comments, tags and entities such as
                    ' "&amp;" are matched as whole units, so a break never splits an entity. For
                    ' example, "Engineering" becomes "Engineering<wbr/>". Encoding happens first,
                    ' at the line above, so the text reaching this point holds no raw "<" or ">"
                    ' from the data.
                    formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                End If
            End If
            Me.Name.Text = formattedValue
    Else
      ' With no name on the record, the column's default value is shown instead.
      Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
    End If

    ' A blank name is shown as a non-breaking space, so the literal never renders empty.
    If Me.Name.Text Is Nothing _
      OrElse Me.Name.Text.Trim = "" Then
      Me.Name.Text = "&nbsp;"
    End If

  End Sub

  ''' <summary>
  '''  This function generates the Image URL and Image Link values and set using ImageURL property of themage Web_server control
  ''' </summary>
  Public Overridable Sub SetPhoto()

        ' Populate the Image Url from the Image URL Format and set 
    ' using Imageurl property of Image Web server control
         If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
            ' The image URL carries the encrypted table name, column name and record key.
            Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Me.Page.Encrypt("Departments",true), Me.Page.Encrypt("Photo",true), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
            Me.Photo.Visible = True
        Else
            ' The image is hidden when the record has no photo.
            Me.Photo.Visible = false
        End If
    
  End Sub

  Public Overridable Sub SetNameLabel()
    ' To customize, override this method in Departments-Mobile.
  End Sub

  Public Overridable Sub SetPhotoLabel()
    ' To customize, override this method in Departments-Mobile.
  End Sub

  Public Overridable Sub ResetControl()
    ' To customize, override this method in Departments-Mobile.
  End Sub

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  ''' <param name="formula">An expression {Table.column} to be evaluated</param>
  ''' <param name="dataSourceForEvaluate">Record on which to evaluate the expression on</param>
  ''' <param name="format">Format string to apply on the result. 
  ''' <example>To format currency enter C2 in the format field</example>
  ''' <seealso cref="BaseClasses.Data.BaseColumn.FormatValue()">For Format Syntax</seealso></param>
  ''' <param name="variables">Dictionary containing the custom variables and the values</param>
  ''' <remarks>For more complex calculations user can define variables and values in Dictionary. These variables will 
  ''' be evaluated before the expression is evaluated.
  ''' <example>Variable should start with character '$'. Code Snippet will be as below
  ''' <code>Dim variables As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
  ''' variables.add("$TaskCount", 0) 'initialize variable for counter
  ''' variables("$TaskCount") = CInt(variables("$TaskCount")) + 1 'increment to the counter
  ''' counterProperty.Text = criteriaUtil.EvaluateFormula("Count({Tasks.TaskID})", record, "N0", variables) 'Evaluate expression</code></example>
  ''' For static expression, just passing an expression in the first parameter should work.
  ''' <example>textProperty.Text = criteriaUtil.EvaluateFormula("{Clients.FirstName} & &quot; &quot; & {Clients.LastName}", record)</example>
  ''' </remarks>
  ''' <seealso cref="BaseClasses.Data.BaseRecord.GetCustomExpressionValue(BaseClasses.Data.BaseCustomExpression)">Reference to how internally custom property is evaluated</seealso>
  '''     
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
    If e Is Nothing Then
      e = new FormulaEvaluator()
    End If
    ' Variables are cleared on every call, so an evaluator passed in loses any variables it held
    ' before.
    e.Variables.Clear()
    'Add variables and values to evaluator
    If variables IsNot Nothing Then
      For Each kvp As KeyValuePair(Of String, Object) In variables
        e.Variables.Add(kvp.Key, kvp.Value)
      Next kvp
    End If
    
    ' With no record given, the formula is evaluated against this control's own record.
    If dataSourceForEvaluate Is Nothing
      e.DataSource = Me.DataSource
    Else
      e.DataSource = dataSourceForEvaluate
    End If
    e.CallingControl = Me

    Dim retVal As Object = e.Evaluate(formula)
    
    ' A null result is returned as an empty string, and the format is not applied.
    If retVal Is Nothing Then
      return ""
    End If
    If String.IsNullOrEmpty(format) = False Then
      ' The format string is ignored when the formula already calls Format(, so the value is not
      ' formatted twice.
      If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
        return BaseFormulaUtilsGEN.Format(retVal, format)
      end if
      
    End If
    return retVal.ToString()
  End Function
  
  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
    Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
  End Function 

  ''' <summary>
  '''  This function evaluates the formula
  ''' </summary>
  Public Overridable Function EvaluateFormula(ByVal formula As String) As String
    Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
  End Function 

  Public Overridable Sub RegisterPostback()

  End Sub

  ''' <summary>
  '''  This function saves all the data to table
  ''' </summary>
  Public Overridable Sub SaveData()
    ' Load the Data from the Database.
    Me.LoadData()
    'If the RecordControl Panel is not visible OR
    'If the Current Selected Row is NO_Al, then dont
    'Save the data
    Dim _Panel As Panel = MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel")
    If Not IsNothing( _Panel ) _
      AndAlso Not _Panel.Visible Then 
     Return
    End If
    
    If (IsNothing( Me.DataSource)) Then
      Return
    End If
    Me.Validate()
    Me.GetUIData()

    ' Save the data to the database.
    If Me.DataSource.IsAnyValueChanged Then
      ' The parent is saved before its job openings, and only if a value changed.
      Me.DataSource.Save()
    End If
    
    ' These flags make PreRender reload and rebind after the save.
    Me.DataChanged = True
    Me.ResetData = True
     
    Dim JobOpeningsTableControlObj As JobApplicationSystem.UI.Controls.Show_Departments_Mobile.JobOpeningsTableControl = MiscUtils.FindControlRecursively(Me.Page, "JobOpeningsTableControl")
    ' The child table is saved even when the parent had no changes.
    JobOpeningsTableControlObj.SaveData()

  End Sub

  Public Overridable Sub GetUIData()

    Me.GetName()

  End Sub

  Public Overridable Sub GetName()

  End Sub

  ''' <summary>
  '''  This function creates the where clause
  ''' </summary>
  Public Overridable Function CreateWhereClause() As WhereClause
    'Initialize clean where clause
    Dim anyOpenTile As Boolean = False
    Dim allOpenTile As Boolean = False
    ' Clears any filter left on the shared table instance so it does not restrict this lookup.
    DepartmentsTable.Instance.InnerFilter = Nothing

    Dim wc As WhereClause = New WhereClause()

    '
    'Get the unique key value that was supplied in the Query String
    '
    '
    Dim keyValueString As String = CType(Me.Page,BaseApplicationPage).Decrypt(Me.Page.Request.QueryString("Departments"))
    If keyValueString Is Nothing OrElse _
                  keyValueString.Trim = "" Then
      Throw new Exception(CType(Me.Page,BaseApplicationPage).GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Departments"))
    End If
    HttpContext.Current.Session("QueryString in Show-Departments-Mobile") = keyValueString

    ' The key may arrive as an XML key or as a raw ID value. Both forms filter on ID0.
    If KeyValue.IsXmlKey(keyValueString) Then
      Dim pk As KeyValue = KeyValue.XmlToKey(keyValueString)
      wc.iAND(BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pk.GetColumnValueString(BaseDepartmentsTable.ID0))
    Else
      wc.iAND(BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, keyValueString)
    End If

    Return wc
  End Function

  Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    ' This function creates a where caluse based on the ToString value   
    '

    'Remove any Table filter, for tile based searching
    DepartmentsTable.Instance.InnerFilter = Nothing

    ' Returns an empty where clause. Only the table filter is cleared.
    Dim wclause as new WhereClause()
    Dim anyOpenTile As Boolean = False
    Dim allOpendTile As Boolean = False
    Dim appRelativeVirtualPath As String = HttpContext.Current.Session("AppRelativeVirtualPath")
    

    Return wclause
    
  End Function
  
  Public Overridable Function FormatSuggestions( _
                    ByVal prefixText As String, _
                    ByVal resultItem As String, _
                    ByVal columnLength As Integer, _
                    ByVal AutoTypeAheadDisplayFoundText As String, _
                    ByVal autoTypeAheadSearch As String, _
                    ByVal AutoTypeAheadWordSeparators As String, _
                    ByVal resultList As ArrayList) As Boolean
    Return FormatSuggestions(prefixText, resultItem, _
                  columnLength, _
                  AutoTypeAheadDisplayFoundText, _
                  autoTypeAheadSearch, _
                  AutoTypeAheadWordSeparators, _
                  resultList, False)
  End Function
  
  Public Overridable Function FormatSuggestions( _
                    ByVal prefixText As String, _
                    ByVal resultItem As String, _
                    ByVal columnLength As Integer, _
                    ByVal AutoTypeAheadDisplayFoundText As String, _
                    ByVal autoTypeAheadSearch As String, _
                    ByVal AutoTypeAheadWordSeparators As String, _
                    ByVal resultList As ArrayList, _
                    ByVal stripHTML As Boolean) As Boolean

    ' HTML is stripped from both strings before any index is taken, so tags do not shift match
    ' positions.
    If stripHTML Then
      prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
      resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
    End If
    ' First find the starting position for the prefixText.
    Dim foundIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf( _
          prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
    Dim retVal As Boolean = False
    Dim formattedResultItem As String = ""
    Dim wordsStartingWithSearchString As Boolean = False
    Dim appendAtTheEnd As Boolean = False


    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundIndex <> 0 Then
      Dim pattern As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      If pattern.IsMatch(resultItem) Then
        foundIndex = pattern.Match(resultItem).Index
        wordsStartingWithSearchString = True
      End If
      ' Check to see if the word prefix is using "" then find if any of the words are starting with prefixText using some wild char.

      If foundIndex >= 0 AndAlso Not resultItem(foundIndex).ToString() = " " Then
        Dim leadingWildCharPattern As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If leadingWildCharPattern.IsMatch(resultItem) Then
          foundIndex = leadingWildCharPattern.Match(resultItem).Index
          wordsStartingWithSearchString = True
        End If
      End If
    End If

    ' Continues only for a match at the start, a word-start match, or "anywhereinstring" mode.
    If foundIndex = 0 Or wordsStartingWithSearchString Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
      If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then

        Dim newFoundIndexPattern As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso newFoundIndexPattern.IsMatch(resultItem) Then
          foundIndex = newFoundIndexPattern.Match(resultItem).Index
          wordsStartingWithSearchString = True
        End If
        ' If the Index of found text is some spaces away from the end of the string then set appendAtTheEnd to True so that remaining spaces can be added from the beginning of the result string
        If Len(resultItem) - foundIndex <= columnLength Then
          If foundIndex = 0 Then
            formattedResultItem = resultItem
          Else
            formattedResultItem = resultItem.Substring(foundIndex)
          End If
        Else
          formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex, foundIndex + columnLength)
        End If

      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
        'Now we want to get the reaminig string and put at the end of the string
        Dim remColumnLen As Integer = columnLength / 2

        ' Picks the display window. If the whole item fits, it is used as is. If the match is near
        ' the end, the last columnLength characters are shown. If it is near the start, the first
        ' columnLength characters are shown. Otherwise the window is centred on the match: with
        ' columnLength 20 and foundIndex 50, it spans 40 to 60.
        If Len(resultItem) <= columnLength Then
          formattedResultItem = resultItem
        ElseIf foundIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundIndex < remColumnLen Then
          formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.backward)
        ElseIf foundIndex <= remColumnLen Then
          formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength)
        Else
          formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - remColumnLen, foundIndex - remColumnLen + columnLength, StringUtils.Direction.both)
        End If

      ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
        ' In this ComException, get the text before the foundIndex and extend it to the next occurence of the white space.
        ' Get the next occurence of the white space after the found index.

        Dim whiteSpacePattern As Regex = New Regex("\s", RegexOptions.IgnoreCase)
        ' Extends the match to the next whitespace after it, or to the end of the text if there is
        ' none. Up to columnLength characters ending at that point are then kept.
        Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundIndex, 0), StringComparison.CurrentCultureIgnoreCase)
        If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundIndex + 1) Else endOfMatch = foundIndex + 1
        If whiteSpacePattern.IsMatch(resultItem, endOfMatch) Then
          foundIndex = whiteSpacePattern.Match(resultItem, endOfMatch).Index
        Else
          foundIndex = resultItem.Length
        End If
        If foundIndex > Len(resultItem) Then
          foundIndex = Len(resultItem)
        End If
        If foundIndex <= columnLength Then
          formattedResultItem = resultItem.Substring(0, foundIndex)
        Else
          formattedResultItem = StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - columnLength, foundIndex, StringUtils.Direction.backward)
        End If
      End If

      ' Trimming can cut the prefix out of the window. If so, no suggestion is added and the
      ' method returns False.
      Dim selectedStartIndex As Integer = formattedResultItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
      If selectedStartIndex < 0 Then
        ' This should not happen but just in case we came across some issue we are not able to find he selected start index
        Return False
      End If
      Dim newLineLoc As Integer

      ' Keeps only the line that holds the match. CrLf is listed before Lf so a two-character
      ' break is matched and removed as one unit.
      Dim newLinePattern As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)
      newLineLoc = -1
      If newLinePattern.IsMatch(formattedResultItem, selectedStartIndex) Then
        newLineLoc = newLinePattern.Match(formattedResultItem, selectedStartIndex).Index
      End If

      If newLineLoc > -1 Then
        ' The cut happens after selectedStartIndex, so that index stays valid for the backward
        ' search below.
        formattedResultItem = formattedResultItem.Substring(0, newLineLoc)
      End If

      Dim newLineBeforeSelectedItemLoc As Integer
      Dim newLineBeforeSelectedItemPattern As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.RightToLeft Or RegexOptions.IgnoreCase)
      newLineBeforeSelectedItemLoc = -1
      If newLineBeforeSelectedItemPattern.IsMatch(formattedResultItem, selectedStartIndex) Then
        newLineBeforeSelectedItemLoc = newLineBeforeSelectedItemPattern.Match(formattedResultItem, selectedStartIndex).Index
      End If

      If newLineBeforeSelectedItemLoc > -1 Then
        ' Drops everything up to and including the last line break before the match.
        formattedResultItem = formattedResultItem.Substring(newLineBeforeSelectedItemLoc + newLineBeforeSelectedItemPattern.Match(formattedResultItem, selectedStartIndex).Length)
      End If

      ' Empty results and duplicates are not added. The return value is True only when a new entry
      ' was added to resultList.
      If Not String.IsNullOrEmpty(formattedResultItem) AndAlso Not resultList.Contains(formattedResultItem) Then
        resultList.Add(formattedResultItem)
        retVal = True
      End If
    End If
    Return retVal
  End Function

  ''' <summary>
  '''  This applies all the validation fromthe UI as well as additional validation specified in Business logic.
  ''' </summary>
  Public Overridable Sub Validate()

    'Delete this line and add the custom code to Validate the information. 
    Return 

  End Sub

  ''' <summary>
  '''  This function deletes the record from the table
  ''' </summary>
  Public Overridable Sub Delete()

    ' The current object may not be initialized if it was not loaded then return.
    If Me.IsNewRecord Then 
      Return
    End If
    ' RecordUniqueId holds the XML key written by DataBind.
    Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

    BaseDepartmentsTable.DeleteRecord(pk)

    ' Add custom delete logic here.

  End Sub

#End Region

#Region "ViewState Handling"

  ''' <summary>
  ''' Handles any uncaught exceptions
  ''' </summary>
  Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
    Try
      DbUtils.StartTransaction
      Me.RegisterPostback()
      ' Reload and rebind happen only when there is no error on the page, so values the user
      ' entered are kept for correction.
      If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
        ' Re-load the data and update the data source for the control before rendering
        Me.LoadData()
        Me.DataBind()
      End If
    Catch ex as Exception
      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      DbUtils.EndTransaction
    End Try
  End Sub

  Protected overrides Sub SaveControlsToSession()
    MyBase.SaveControlsToSession()

    ' Save filter controls to values to session.
  
  End Sub

  Protected overrides Sub ClearControlsFromSession()
    MyBase.ClearControlsFromSession()

    ' Clear filter controls values from the session
  
  End Sub

  Protected overrides Sub LoadViewState(ByVal savedState As Object)
    MyBase.LoadViewState(savedState)

    ' Missing or empty values leave the defaults in place. "True" or "False" are parsed back to a
    ' Boolean.
    Dim isNewRecordValue As String = ViewState("IsNewRecord")
    If (isNewRecordValue IsNot Nothing) AndAlso (isNewRecordValue.Trim <> "") then
      Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
    End If
    Dim myCheckSum As String = ViewState("CheckSum")
    If (myCheckSum IsNot Nothing) AndAlso (myCheckSum.Trim <> "") then
      Me.CheckSum = myCheckSum
    End If
  
  End Sub

  Protected overrides Function SaveViewState() As Object

    ' These values must be written before the base state is saved, or they are not included in it.
    ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
    ViewState("CheckSum") = Me.CheckSum

    Return MyBase.SaveViewState()

  End Function
#End Region

#Region "Methods to set the state of various components"

  Public Overridable Sub SetCancelButton()
    ' To customize, override this method in Departments-Mobile.
    ' For information on how to do view permissions, please see the documentation
  End Sub

  Public Overridable Sub SetDeleteButton()
    ' To customize, override this method in Departments-Mobile.
    ' For information on how to do view permissions, please see the documentation
  End Sub

  Public Overridable Sub SetEditButton()
    ' To customize, override this method in Departments-Mobile.
    ' For information on how to do view permissions, please see the documentation
  End Sub

#End Region

   
  Public Overridable Sub CancelButton_Click(sender As Object, args As ImageClickEventArgs) 
    '' To customize, override this method in Departments-Mobile.

    Dim shouldRedirect As Boolean = True
    Dim url As String = ""
    
    Try
      
      ' In popup mode, marked by a "target" parameter, the popup is closed by script instead of
      ' redirecting.
      If Me.Page.Request("target") <> "" Then
        shouldRedirect = False
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", true)
      End If
      
    Catch ex As Exception
      shouldRedirect = False
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
     
    End Try  
    
    If shouldRedirect Then
      ' shouldRedirect will be False in popup window mode when Ajax Cancel button is clicked.
      Me.Page.ShouldSaveControlsToSession = True
      Me.Page.RedirectBack()
    End If
  End Sub

  Public Overridable Sub DeleteButton_Click(sender As Object, args As ImageClickEventArgs) 
    '' To customize, override this method in Departments-Mobile.

    Dim shouldRedirect As Boolean = True
    Dim target As String = ""
    Try
         
      DbUtils.StartTransaction

      ' On a page refresh the delete is skipped, so a resubmitted request does not delete twice.
      ' The commit and the opener scripts still run.
      If Not Me.Page.IsPageRefresh Then
        
        If IsNothing(Me.GetRecord()) Then
          Throw New Exception(CType(Me.Page,BaseApplicationPage).GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
        End If
        Me.Delete()
        Me.DataChanged = True
        Me.ResetData = True
        
      End If
      
      Me.Page.CommitTransaction(sender)
      Dim displayField As String = ""
      Dim indexField As String = ""
      Dim formula As String = ""
      Dim indexFieldVal As String = ""
      Dim formulaVal As String = ""

      If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
        target = Me.Page.GetDecryptedURLParameter("Target")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
        indexField = Me.Page.GetDecryptedURLParameter("IndexField")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
        formula = Me.Page.GetDecryptedURLParameter("Formula")
      End If
      If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
        displayField = Me.Page.GetDecryptedURLParameter("DFKA")
      End If

      ' Passes the record's index value and display text back to the opener. The text comes from
      ' Formula if given, otherwise from the index value when DFKA is empty, otherwise from the
      ' DFKA column.
      If target <> "" AndAlso indexField <> "" Then
        If Me IsNot Nothing AndAlso Me.DataSource IsNot Nothing Then
          indexFieldVal = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString()
          If formula <> "" Then
            Dim vars As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' Maps the table code name to the record so the formula can refer to it.
            vars.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
            formulaVal = Me.EvaluateFormula(formula, Me.DataSource, Nothing, vars)
          ElseIf displayField = "" Then
            formulaVal = indexFieldVal
          Else
            formulaVal = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(displayField)).ToString()
          End If
        End If
  
        If formulaVal Is Nothing Then
          formulaVal = indexFieldVal
        End If

        MiscUtils.RegisterAddButtonScript(Me, target, indexFieldVal, formulaVal)
        shouldRedirect = False
      ElseIf target <> "" Then
        MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing) 
        shouldRedirect = False
      End If

    Catch ex As Exception
      ' On failure the work is rolled back, and the user stays on the page with an alert.
      Me.Page.RollBackTransaction(sender)
      shouldRedirect = False
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      
      DbUtils.EndTransaction
    End Try  
    
    If shouldRedirect Then
      Me.Page.ShouldSaveControlsToSession = True
      Me.Page.RedirectBack()
    End If
  End Sub

  Public Overridable Sub EditButton_Click(sender As Object, args As ImageClickEventArgs) 
    '' To customize, override this method in Departments-Mobile.

    Dim url As String = "../Departments/Edit-Departments-Mobile.aspx?Departments={PK}"

    if Page.Request("RedirectStyle") <> "" Then 
      url += "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
    End If
    
    Dim shouldRedirect As Boolean = True
    Dim errorMessage As String = ""
    
    Try
          
      DbUtils.StartTransaction
        
      ' The {PK} placeholder is replaced with the current record's encrypted key, first by this
      ' control and then by the page.
      url = ModifyRedirectUrl(url, "", True)
      url = Me.Page.ModifyRedirectUrl(url, "", True)
     
    Catch ex As Exception
      ' If no record is available, the placeholder expansion throws. The user then stays on the
      ' page and sees an alert.
      Me.Page.RollBackTransaction(sender)
      shouldRedirect = False
      Me.Page.ErrorOnPage = True

      Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
      
      DbUtils.EndTransaction
    End Try   
    
    If shouldRedirect Then
      Me.Page.ShouldSaveControlsToSession = True
      Me.Page.Response.Redirect(url)
    End If
      
  End Sub

#Region "Helper Functions"

    Public Overrides Overloads Function ModifyRedirectUrl( _
    ByVal url As String, _
    ByVal arg As String, _
    ByVal bEncrypt As Boolean) As String

        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl( _
    ByVal url As String, _
    ByVal arg As String, _
    ByVal bEncrypt As Boolean, _
    ByVal includeSession As Boolean) As String

        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    
    Dim rec As DepartmentsRecord = Nothing
    ' Any error from GetRecord is swallowed here. An error is raised only when the URL holds a "{"
    ' placeholder that needs a record.
    Try
      rec = Me.GetRecord
    Catch ex As Exception
    End Try
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

    Dim rec As DepartmentsRecord = Nothing

    Try
      rec = Me.GetRecord
    Catch ex As Exception
    End Try

    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    If includeSession Then
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
      Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function

#End Region


#Region "Custom Methods"
  Public Overridable Function GetRecord() As DepartmentsRecord
    ' Uses the bound record first, then reloads it by the key kept in ViewState. It throws if
    ' neither is available.
    If Me.DataSource IsNot Nothing Then
      Return Me.DataSource
    End If
    
    If Me.RecordUniqueId IsNot Nothing Then
      Return BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
    End If
    
    Throw New Exception(CType(Me.Page,BaseApplicationPage).GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
    
  End Function
#End Region

  
End Class

End Namespace
