#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Collections.Generic

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Edit_Departments

#Region "BaseDepartmentsRecordControl Class"

  ''' <summary>
  ''' The BaseDepartmentsRecordControl class provides the base functionality for the 
  ''' DepartmentsRecordControl control class in the presentation layer of the application.  This control is used to
  ''' interact with records from the Departments table through an HTML form.
  ''' </summary>
  ''' <remarks>
  ''' The DepartmentsRecordControl class should be used as a base class only. This class should
  ''' not be instantiated directly. Instead, the DepartmentsRecordControl class should be instantiated through either the
  ''' DepartmentsRecordControl.ascx user control or a class that extends DepartmentsRecordControl.
  ''' </remarks>
  ''' <seealso cref="DepartmentsRecordControl"></seealso>
  ''' 
  Public Class BaseDepartmentsRecordControl
    Inherits BaseApplicationRecordControl

#Region "Convenience methods to get/set the values of fields"
#Region "getCheckSum"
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

#Region "BaseDepartmentsRecordControl.vb"

    ''' <summary>
    ''' The EvaluateFormulaDelegate field points to the method
    ''' <seealso cref="EvaluateFormula"></seealso>
    ''' </summary>
    ''' 
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula


#Region "Event handlers"
    ''' <summary>
    ''' The Control_Init runs when the DepartmentsRecordControl control is loading
    ''' and is used to set properties in the DepartmentsRecordControl control.
    ''' </summary>
    ''' <param name="sender">
    ''' A reference to the control that raised the event.
    ''' </param>
    ''' <param name="e">
    ''' The event arguments.
    ''' </param>
    ''' 
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

    ''' <summary>
    ''' The Control_Load runs each time the DepartmentsRecordControl control is
    ''' loaded and is used to add event handlers.
    ''' </summary>
    ''' <param name="sender">
    ''' A reference to the control that raised the event.
    ''' </param>
    ''' <param name="e">
    ''' The event arguments.
    ''' </param>
    ''' 
    Overridable Protected Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Name_TextChanged is wired on every load because handlers added with AddHandler are not
      ' kept across postbacks.
      AddHandler Me.Name.TextChanged, AddressOf Me.Name_TextChanged
    End Sub

#End Region

#Region "Operational methods (Load Bind Validate Update Delete)"
    ''' <summary>
    ''' The LoadData method is responsible for loading a DepartmentsRecord from the database
    ''' so that it can be displayed in this DepartmentsRecordControl.  This is done by
    ''' determining the key of the record to load, and then retrieving the record with this key.
    ''' </summary>
    ''' <remarks>
    ''' This LoadData method obtains the key for this record from the RecordUniqueId
    ''' property.  If it is empty, the key is taken from the query string.
    ''' </remarks>
    ''' 
    Overridable Public Sub LoadData()
      If (Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim() <> "") Then
        ' Once DataBind has stored the key of a created record, later loads use that key and the
        ' query string is no longer read.
        Me.DataSource = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
      Else
        Dim wc As WhereClause = CreateWhereClause()
        Dim recordPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)
        If Not recordPanel Is Nothing Then
          recordPanel.Visible = True
        End If
        ' With no query to run, the control binds a blank record and hides the panel, which also
        ' makes SaveData skip saving.
        If wc Is Nothing OrElse Not wc.RunQuery Then
          Me.DataSource = New DepartmentsRecord()
          If Not recordPanel Is Nothing Then recordPanel.Visible = False
        Else
          ' retrieve the record
          Dim recList As DepartmentsRecord() = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecords(wc, Nothing, 0, 2)
          If recList.Length = 0 Then
            ' There are no matching records.
            wc.RunQuery = False
            If Not recordPanel Is Nothing Then recordPanel.Visible = False
          Else
            ' Only the first match is used. It is fetched again by its key so DataSource holds the
            ' full record rather than the list entry.
            Me.DataSource = JobApplicationSystem.Business.BaseDepartmentsTable.GetRecord(recList(0).GetID().ToXmlString(), True)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' The DataBind method binds the DataSource to the controls of this DepartmentsRecordControl.
    ''' </summary>
    ''' 
    Overrides Public Sub DataBind()
      MyBase.DataBind()

      ' Session copies of the controls are cleared before the fields are set from the record.
      Me.ClearControlsFromSession()

      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        ' With no DataSource, the field setters are skipped and the controls keep whatever they
        ' already showed.
        Return
      End If

      Me.SetName()
      Me.SetNameLabel()
      Me.SetPhotoImage()
      Me.SetPhotoLabel()

      Me.IsNewRecord = True
      ' Only a record that already exists in the database clears IsNewRecord and stores its key.
      ' Delete relies on this, because it does nothing while IsNewRecord is True.
      If Me.DataSource.IsCreated Then
        Me.IsNewRecord = False

        If Me.DataSource.GetID() IsNot Nothing Then
          Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
        End If
      End If

      Dim includeControl As Boolean = False

    End Sub

    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()
    End Sub

    ''' <summary>
    ''' The ClearControlsFromSession method is inherited from the DepartmentsRecordControl class.
    ''' </summary>
    ''' 
    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

    End Sub
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)

      Dim isNewRecord As String = CStr(ViewState("IsNewRecord"))
      If Not isNewRecord Is Nothing AndAlso isNewRecord.Trim() <> "" Then
        ' Boolean.Parse accepts only "True" or "False" in any letter case, which is the text
        ' SaveViewState writes with ToString. A blank entry leaves IsNewRecord as it was.
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If

      Dim myCheckSum As String = CStr(ViewState("CheckSum"))
      If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim() <> "" Then
        Me.CheckSum = myCheckSum
      End If

    End Sub

    Protected Overrides Function SaveViewState() As Object
      ' These entries are written before MyBase.SaveViewState runs, because the base call
      ' serializes the ViewState bag and anything set after it would be lost on the next postback.
      ViewState("IsNewRecord") = IsNewRecord.ToString()
      ViewState("CheckSum") = Me.CheckSum

      Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' The SetName method is responsible for 
    ''' formatting the data in Name
    ''' in a format to display on the page.
    ''' </summary>
    ''' 
    Overridable Public Sub SetName()

      If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.NameSpecified) Then

        Dim formattedValue As String = Me.DataSource.Format(JobApplicationSystem.Business.BaseDepartmentsTable.Name)

        Me.Name.Text = formattedValue
      Else
        Me.Name.Text = JobApplicationSystem.Business.BaseDepartmentsTable.Name.Format(JobApplicationSystem.Business.BaseDepartmentsTable.Name.DefaultValue)
      End If

      AddHandler Me.Name.TextChanged, AddressOf Me.Name_TextChanged
    End Sub

    ''' <summary>
    ''' The SetPhotoImage method is responsible for 
    ''' formatting the data in Photo
    ''' in a format to display on the page.
    ''' </summary>
    '''
    Overridable Public Sub SetPhotoImage()

      If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.PhotoSpecified) Then

        ' Clicking sets gPersist so the popup stays open, and moving the mouse off the image
        ' closes it.
        Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")
        Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")

        Dim formattedValue As String = System.Web.HttpUtility.HtmlEncode(JobApplicationSystem.Business.BaseDepartmentsTable.Photo.Name)

        If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
          formattedValue = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
        End If

        ' The popup call is passed to delayRolloverPopup as a string, so its own arguments are
        ' quoted with escaped quotes inside it. The table name, the URL-encoded record ID and the
        ' column name are each encrypted before being placed in the script.
        Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Departments", True) & "\"", \""" & Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()), True) & "\"", \""" & Me.Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, formattedValue.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")

        ' The image URL carries the key in XML form, while the hover script above uses the ID's
        ' ToString form.
        Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(JobApplicationSystem.Business.BaseDepartmentsTable.Photo, Me.Page.Encrypt("Departments", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)

        Me.PhotoImage.Visible = true

      Else
        ' With no stored photo, the image and its hover script are not shown.
        Me.PhotoImage.Visible = false

      End If
    End Sub

    ''' <summary>
    ''' The SetNameLabel method is used to set whether the label is drawn on the screen.
    ''' </summary>
    '''
    Overridable Public Sub SetNameLabel()
    End Sub

    ''' <summary>
    ''' The SetPhotoLabel method is used to set whether the label is drawn on the screen.
    ''' </summary>
    '''
    Overridable Public Sub SetPhotoLabel()
    End Sub

    ''' <summary>
    ''' The ResetControl method is responsible for reseting the control and its sub controls
    ''' to remove any changes made by the user.
    ''' </summary>
    '''
    Overridable Public Sub ResetControl()
    End Sub


    ''' <summary>
    ''' The EvaluateFormula method evaluates a calculation specified in the Formula parameter
    ''' by substituting data for column names in the Formula.
    ''' </summary>
    ''' <param name="formula">
    ''' Formula is a string that represents a calculation to be evaluated.  The Formula can
    ''' reference columns in the specified table by enclosing the column name in braces.  For
    ''' example, {Amount} refers to the Amount column of the specified table.
    ''' <br /><br />
    ''' Formula can also specify User Variables.  User variables are prefixed with an @ sign.
    ''' For example, @MyVariable.
    ''' </param>
    ''' <param name="dataSourceForEvaluate">
    ''' Indicates the record on which to evaluate the formula.  If dataSourceForEvaluate is
    ''' null, the formula will evaluate on the DataSource that is set for this control.
    ''' </param>
    ''' <param name="format">
    ''' indicates the format specifier to use when formatting the results of the calculation
    ''' as a string.
    ''' <br /><br />
    ''' If format is an empty string, then no formatting will be done, and the result
    ''' will be converted to a string using the ToString() method.
    ''' </param>
    ''' <param name="variables">
    ''' A dictionary that maps variable names (without the @ sign) to values for the variables.
    ''' <br /><br />
    ''' If no variables are used in the formula, then variables can be null.
    ''' </param>
    ''' 
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

      If e Is Nothing Then
        e = New FormulaEvaluator()
      End If

      ' A passed-in evaluator is reused, so its variables are cleared first to stop values from an
      ' earlier call from leaking into this formula.
      e.Variables.Clear()

      If variables IsNot Nothing Then
        For Each de As KeyValuePair(Of String, Object) In variables
          e.Variables.Add(de.Key, de.Value)
        Next
      End If

      ' A Nothing record means the formula reads this control's own DataSource.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If

      e.CallingControl = Me

      Dim result As Object = e.Evaluate(formula)

      ' A Nothing result becomes an empty string and is never formatted.
      If result Is Nothing Then
        Return ""
      End If

      ' The format is applied only when the formula does not call Format( itself, which avoids
      ' formatting an already formatted string.
      If Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
        Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
      Else
        Return result.ToString()
      End If

    End Function

    ''' <summary>
    ''' The shorter overloads default includeDS to True and pass no evaluator, so each of those
    ''' calls builds a new FormulaEvaluator.
    ''' </summary>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(Formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
      Return EvaluateFormula(Formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(Formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(Formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(Formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(Formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(Formula As String) As String
      Return EvaluateFormula(Formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    ''' <summary>
    ''' The RegisterPostback method is responsible for registering the control IDs of Submit, Reset and 
    ''' Button controls.  
    ''' </summary>
    ''' 
    Public Overridable Sub RegisterPostback()
    End Sub
    Private _PreviousUIData As New Hashtable()
    Public Overridable Property PreviousUIData As Hashtable
      Get
        Return _PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        _PreviousUIData = value
      End Set
    End Property
#Region " Save UI Data "

    ''' <summary>
    ''' Save Data copies the data from the UI fields into the database record that was
    ''' previously loaded using Load Data.
    ''' </summary>
    ''' <remarks>
    ''' SaveData reloads the record, calls Validate and GetUIData, and saves the record
    ''' if any value has changed.
    ''' </remarks>
    ''' 
    Public Overridable Sub SaveData()
      ' Reloading first makes columns the form does not post, such as an unchanged photo, keep
      ' their database values when GetUIData overwrites only the fields it reads.
      Me.LoadData() 'In case of partial save, we want to load the record from database first before 
      'overwriting the data from UI

      Dim recordPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)
      ' A hidden panel means LoadData found no matching record or skipped the query, so there is
      ' nothing to update.
      If Not IsNothing(recordPanel) AndAlso Not recordPanel.Visible Then
        Return
      End If

      If IsNothing(Me.DataSource) Then
        Return
      End If

      Me.Validate()
      Me.GetUIData()
      ' Save is called only when a column value differs, so an unchanged form causes no database
      ' write.
      If Me.DataSource.IsAnyValueChanged Then
        Me.DataSource.Save()
      End If
      ' These flags are set even when nothing was saved, so PreRender still reloads and rebinds
      ' the record from the database.
      Me.DataChanged = True
      Me.ResetData = True
    End Sub

    ''' <summary>
    ''' The GetUIData method is called to copy the data in the UI to the DataSource
    ''' for this DepartmentsRecordControl.  This method is called by the Save method
    ''' in the DepartmentsRecordControl before saving the record to the database.
    ''' </summary>
    ''' 
    Public Overridable Sub GetUIData()
      Me.GetName()
      Me.GetPhoto()
    End Sub

    Public Overridable Sub GetName() 

      ' The typed text is parsed into the Name column on every save, even when it is unchanged.
      Me.DataSource.Parse(Me.Name.Text, JobApplicationSystem.Business.BaseDepartmentsTable.Name)
    End Sub

    Public Overridable Sub GetPhoto()
        ' The photo is parsed only when a file with a name and at least one byte was posted.
        ' Otherwise the photo loaded by LoadData stays as it is.
        If ( Not (Me.Photo.PostedFile Is Nothing) )  AndAlso Me.Photo.PostedFile.FileName.Length > 0 AndAlso _
            Me.Photo.PostedFile.ContentLength > 0 Then
            Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetFileContent(Photo.PostedFile), JobApplicationSystem.Business.BaseDepartmentsTable.Photo)
      End If
    End Sub


#End Region

#Region "Create Where Clause"


    ''' <summary>
    ''' The CreateWhereClause method is used to create a WhereClause that
    ''' is based on the qualified-keys that are in the query string.
    ''' </summary>
    ''' <returns>
    ''' The WhereClause that was created.
    ''' </returns>
    ''' <seealso cref="BaseClasses.Data.WhereClause"></seealso>
    ''' 
    Public Overridable Function CreateWhereClause() As WhereClause

      ' Clearing the table's shared InnerFilter keeps a filter left from earlier use from
      ' narrowing the lookup by key.
      DepartmentsTable.Instance.InnerFilter = Nothing
      Dim where As WhereClause = New WhereClause()

      ' Get the primary key information from the query string
      Dim qs_Departments As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Departments"))
      ' A missing or blank Departments parameter stops the page with the localized message, with
      ' {URL} replaced by the parameter name.
      If qs_Departments Is Nothing OrElse qs_Departments.Trim() = "" Then
        Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Departments"))
      Else
	    ' The decrypted key is kept in session under a page-specific name.
	    HttpContext.Current.Session("QueryString in Edit-Departments") = qs_Departments
      End If
      ' The key may arrive as an XML KeyValue or as a plain ID value. Both forms produce the same
      ' equality test on ID0.
      If BaseClasses.Data.KeyValue.IsXmlKey(qs_Departments) Then
        Dim pkValDepartments As KeyValue = BaseClasses.Data.KeyValue.XmlToKey(qs_Departments)
        where.iAND(JobApplicationSystem.Business.BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValDepartments.GetColumnValueString(JobApplicationSystem.Business.BaseDepartmentsTable.ID0))
      Else
        ' The Key in the QueryString is not in XML format.
        where.iAND(JobApplicationSystem.Business.BaseDepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qs_Departments)
      End If


      Return where
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

      ' No search conditions are added here, so this returns an empty WhereClause.
      DepartmentsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()

      Dim joinSearchTextBuilder As Boolean = false
      Dim joinFindSearchTextBuilder As Boolean = false

      Dim AppRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))

      Return wc
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
      Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean

      If stripHTML Then
        prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
        resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
      End If

      ' Both strings are uppercased in the current culture. startIndex is -1 when the prefix does
      ' not occur at all.
      Dim startIndex As Integer = ((resultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))))
      Dim resultString As String = ""
      Dim firstWordMatch As Boolean = False
      Dim resultAdded As Boolean = False

      If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring")) And startIndex <> 0 Then
        ' substring starts with match not at the beginning of the string.  Check for other words in which the substring starts with the prefixText
        Dim testRegex As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
        If testRegex.IsMatch(resultItem) Then
          ' This index points at the separator that precedes the prefix, not at the prefix itself.
          startIndex = testRegex.Match(resultItem).Index
          firstWordMatch = True
        End If

        If startIndex >= 0 AndAlso resultItem(startIndex).ToString() <> " " Then
          testRegex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)

          If testRegex.IsMatch(resultItem) Then
            startIndex = testRegex.Match(resultItem).Index
            firstWordMatch = True
          End If
        End If
      End If

      ' Or evaluates every operand here, unlike OrElse.
      If startIndex = 0 Or firstWordMatch Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then

          Dim rx As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
          If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso rx.IsMatch(resultItem) Then
            startIndex = rx.Match(resultItem).Index
            firstWordMatch = True
          End If

          ' For example, a 30-character item with the match at 10 and columnLength 25 leaves 20
          ' characters, which fit, so the rest of the item from index 10 is used.
          If Len(resultItem) - startIndex <= columnLength Then
            If startIndex = 0 Then
              resultString = resultItem
            Else

              resultString = resultItem.Substring(startIndex)
            End If
          Else
            resultString = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex, startIndex + columnLength, StringUtils.Direction.Forward)
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then

          ' CInt rounds halves to even, so a columnLength of 25 gives 12 and a columnLength of 15
          ' gives 8.
          Dim halfColumnLength As Integer = CInt(columnLength / 2)
          If Len(resultItem) <= columnLength Then
            resultString = resultItem
          Else
            ' When the match sits near the end, the last columnLength characters are shown so the
            ' match stays visible.
            If startIndex + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - startIndex) < halfColumnLength Then
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
            ElseIf startIndex <= halfColumnLength Then
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
            Else
              resultString = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - halfColumnLength, startIndex - halfColumnLength + columnLength, StringUtils.Direction.Both)
            End If
          End If

        ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
          Dim rx As Regex = New Regex("\s", RegexOptions.IgnoreCase)
          ' The end moves to the first whitespace after the end of the match, so the matched word is
          ' shown whole. With no whitespace, the item's full length is used.
          Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startIndex, 0), System.StringComparison.CurrentCultureIgnoreCase)
          If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startIndex + 1) Else endOfMatch = startIndex + 1
          If rx.IsMatch(resultItem, endOfMatch) Then
            startIndex = rx.Match(resultItem, endOfMatch).Index
          Else
            startIndex = resultItem.Length
          End If
          If startIndex > Len(resultItem) Then
            startIndex = Len(resultItem)
          End If

          ' If the end falls within the first columnLength characters, the text is taken from the
          ' start of the item.
          If startIndex <= columnLength Then
            resultString = resultItem.Substring(0, startIndex)
          Else
            resultString = StringUtils.GetSubstringWithWholeWords(resultItem, startIndex - columnLength, startIndex, StringUtils.Direction.Backward)
          End If
        End If

        ' Trimming to whole words can drop the prefix from the text. In that case no suggestion is
        ' added.
        Dim listItemStartIndex As Integer = (resultString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase))
        If listItemStartIndex < 0 Then
          Return False
        End If

        Dim carriageReturnRegex As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase)

        ' break at new line
        Dim carriageReturnIndex As Integer = -1
        ' The suggestion stops at the first line break after the match.
        If carriageReturnRegex.IsMatch(resultString, listItemStartIndex) Then
          carriageReturnIndex = carriageReturnRegex.Match(resultString, listItemStartIndex).Index
        End If
        If carriageReturnIndex > -1 Then
          resultString = resultString.Substring(0, carriageReturnIndex)
        End If

        Dim reverseCarriageReturnRegex As Regex = New Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
        Dim reverseCarriageReturnIndex As Integer = -1
        ' RightToLeft searches backward from the match, finding the nearest line break before it,
        ' and only the text after that break is kept.
        If reverseCarriageReturnRegex.IsMatch(resultString, listItemStartIndex) Then
          reverseCarriageReturnIndex = reverseCarriageReturnRegex.Match(resultString, listItemStartIndex).Index
        End If
        If reverseCarriageReturnIndex > -1 Then
          resultString = resultString.Substring(reverseCarriageReturnIndex + reverseCarriageReturnRegex.Match(resultString, listItemStartIndex).Length)
        End If

        ' Empty strings and text already in the list are not added, so the return value is True
        ' only for a new entry.
        If Not String.IsNullOrEmpty(resultString) AndAlso Not resultList.Contains(resultString) Then
          resultList.Add(resultString)
          resultAdded = True
        End If
      End If

      Return resultAdded

    End Function

#End Region

#Region " Validate "


    ''' <summary>
    ''' The Validate method performs additional validation before the record is saved.
    ''' </summary>
    Overridable Public Sub Validate()
   
    End Sub
#End Region

#End Region

#Region "Delete Data"

    ''' <summary>
    ''' The Delete method deletes the record with the specified RecordUniqueId from 
    ''' the database.
    ''' </summary>
    ''' <remarks>
    ''' The 
    ''' <seealso cref="JobApplicationSystem.Business.BaseDepartmentsTable.DeleteRecord(KeyValue)"></seealso>
    ''' method is called to delete the record.  A new record is not deleted.
    ''' </remarks>
    ''' 
    Overridable Public Sub Delete()
      ' Delete the record from the database.
      If Not Me.IsNewRecord Then
        ' RecordUniqueId holds the XML key that DataBind stored from the created record's ID.
        Dim key As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)
        JobApplicationSystem.Business.BaseDepartmentsTable.DeleteRecord(key)
      End If

    End Sub
#End Region


#Region "Event Handler delegations"

    ''' <summary>
    ''' The Control_PreRender runs just before the DepartmentsRecordControl control is
    ''' rendered and reloads and rebinds the record when the data has changed.
    ''' </summary>
    ''' <param name="sender">
    ''' A reference to the control that raised the event.
    ''' </param>
    ''' <param name="e">
    ''' The event arguments.
    ''' </param>
    ''' 
	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

      Try
        ' Reload and bind run inside one transaction, and Finally ends it even when they throw.
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        ' The record is reloaded only when the page has no error and it is a refresh, a change or
        ' a reset. Otherwise the posted form values stay on screen.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then 
          Me.LoadData()
          Me.DataBind()
        End If

      Catch ex As Exception
        ' Errors are shown to the user as a script alert rather than raised to the page.
        MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction()
      End Try
    End Sub

#Region "Handle column events"

    Protected Overridable Sub Name_TextChanged(ByVal sender As Object, ByVal args As EventArgs) 
    End Sub


#End Region

#End Region

#Region "Properties"
	Public Property RecordUniqueId() As String
      Get
        ' The key is kept in view state, so it survives postbacks without reading the query string
        ' again.
        Return CType(ViewState("BaseDepartmentsRecordControl_Rec"),String)
      End Get
      Set(ByVal value As String)
        ViewState("BaseDepartmentsRecordControl_Rec") = value
      End Set
    End Property

    Shadows Public Property DataSource() As JobApplicationSystem.Business.DepartmentsRecord
      Get
        Return CType(_DataSource,JobApplicationSystem.Business.DepartmentsRecord)
      End Get
      Set(ByVal value As JobApplicationSystem.Business.DepartmentsRecord)
        _DataSource = value
      End Set
    End Property

    Public Property DisplayLastPage() As Boolean

#Region "Helper Properties"

    Public ReadOnly Property Name() As System.Web.UI.WebControls.TextBox
      Get
        ' Each access searches the control tree again. A control with this ID but of another type
        ' makes the cast throw.
        Return CType(MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.TextBox)
      End Get
    End Property

    Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property

    Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
      End Get
    End Property

    Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
      Get
        Return CType(MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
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

#Region "Helper Functions"
    
    Overrides Public Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function  
    
    Overrides Public Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function  

    Overrides Public Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
      Dim rec As DepartmentsRecord = Nothing
      Try
          ' A failure to get the record is ignored here. It only matters when the URL contains {
          ' placeholders that need record data.
          rec = Me.GetRecord
      Catch ex As Exception
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
          ' Localization.
          Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Overrides Public Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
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
         ' Passing False keeps session values out of the expression evaluation.
         Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
      End If
    End Function  

    Overridable Function GetRecord() As JobApplicationSystem.Business.DepartmentsRecord
            ' The bound DataSource takes priority. Without one, the record is fetched by the
            ' stored key, and with no key an error is raised.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

      If Not (Me.RecordUniqueId Is Nothing) Then
        Return JobApplicationSystem.Business.BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
      End If
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
	End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property

#End Region

#Region "Attributes persisted in view state"

    ''' <summary>
    ''' The TotalPages property represents total number of pages that will be calculated
    ''' This property will be calculated from total PageSize and total number of
    ''' records.
    ''' </summary>
    ''' <remarks>
    ''' The equation to calculate total pages is:
    ''' <list type="bullet">
    ''' <item>TotalPages = Math.Ceiling(TotalRecords / PageSize);</item>
    ''' </list>
    ''' </remarks>
    Public Property TotalPages() As System.Int32
      Get
        Return _TotalPages
      End Get
      Set(Value As System.Int32)
        _TotalPages = Value
      End Set
    End Property
    Private _TotalPages As System.Int32

    ''' <summary>
    ''' The PageIndex property determines which group of records should be displayed.
    ''' </summary>
    Public Property PageIndex() As System.Int32
      Get
        Return _PageIndex
      End Get
      Set(Value As System.Int32)
        _PageIndex = Value
      End Set
    End Property
    Private _PageIndex As System.Int32

    ''' <summary>
    ''' The PageSize property represents the number of records to display per page.
    ''' </summary>
    Public Property PageSize() As System.Int32
      Get
        Return _PageSize
      End Get
      Set(Value As System.Int32)
        _PageSize = Value
      End Set
    End Property
    Private _PageSize As System.Int32

    ''' <summary>
    ''' The TotalRecords property represents the total number of records there are for the
    ''' current query.
    ''' </summary>
    ''' <remarks>
    ''' This property is used to calculate total pages.
    ''' </remarks>
    Public Property TotalRecords() As Int32
      Get
        Return _TotalRecords
      End Get
      Set(Value As Int32)
        ' TotalPages is recalculated only when PageSize is positive. For example, 45 records with
        ' a PageSize of 20 gives Ceiling(2.25), which is 3. Setting PageSize afterwards does not
        ' update TotalPages.
        If Me.PageSize > 0 Then
          Me.TotalPages = CInt(Math.Ceiling(Value / Me.PageSize))
        End If
        
        Me._TotalRecords = Value
      End Set
    End Property
    Private _TotalRecords As System.Int32

#End Region

#End Region

  End Class

#End Region

End Namespace
