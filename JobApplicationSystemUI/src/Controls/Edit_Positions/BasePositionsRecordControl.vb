#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region
  
Namespace Controls.Edit_Positions

#Region "Control Class"

''' <summary>
''' The BasePositionsRecordControl implements the user interface for the Positions table.
''' </summary>
Public Class BasePositionsRecordControl
        Inherits BaseApplicationRecordControl

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init

        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            ' Setup the filter event handlers.

            AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged

        End Sub

#End Region
  
#Region "Helper Properties"
        
    Public Overridable Property PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable
    
    Public Property RecordUniqueId() As String
        Get
            ' Kept in view state, so the id survives postbacks.
            Return CType(ViewState("BasePositionsRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BasePositionsRecordControl_Rec") = value
        End Set
    End Property
    
    Public Property DataSource() As PositionsRecord
        Get
            Return CType(Me._DataSource, PositionsRecord)
        End Get
        Set(ByVal value As PositionsRecord)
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
    
    Private _PageSize As Integer
    Public Property PageSize() As Integer
        Get
            Return Me._PageSize
        End Get
        Set(ByVal value As Integer)
            Me._PageSize = value
        End Set
    End Property
    
    Private _TotalRecords As Integer
    Public Property TotalRecords() As Integer
        Get
            Return Me._TotalRecords
        End Get
        Set(ByVal value As Integer)
        
            If Me.PageSize > 0 Then
                ' VB "/" is floating-point division, so 25 records at a PageSize of 10 gives 2.5,
                ' which rounds up to 3 pages. When PageSize is 0 or less, TotalPages is left
                ' unchanged, so PageSize must be set before this property for the page count to
                ' follow.
                Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
            End If
            Me._TotalRecords = value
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
    
    Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
        Get
            ' The control is looked up by ID on every access. Each of these properties depends on
            ' a control with exactly this ID existing in the markup.
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
        End Get
    End Property
    
    Public ReadOnly Property PhotoImage() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoImage"), System.Web.UI.WebControls.Image)
        End Get
    End Property
    
    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property
    
    Public ReadOnly Property Title1() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As PositionsRecord = Nothing

        Try
            rec = Me.GetRecord

        Catch

            ' If an exception occurs don't substitute any field values.

        End Try

        ' If GetRecord fails or returns nothing, a URL without "{" is still evaluated with no
        ' record. A URL with field references throws, because they cannot be filled in.
        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Dim rec As PositionsRecord = Nothing

        Try
            rec = Me.GetRecord

        Catch

            ' If an exception occurs don't substitute any field values.

        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            ' With includeSession False, the overload that takes an explicit False flag is called
            ' instead of the default one.
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If

    End Function
    
    ''' <summary>
    ''' A record already loaded is reused. Otherwise RecordUniqueId must be set, or this throws, and
    ''' the record is read by that id on every call.
    ''' </summary>
    Public Overridable Function GetRecord() As PositionsRecord
    
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If

        If Me.RecordUniqueId Is Nothing Then
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End If

        Return JobApplicationSystem.Business.BasePositionsTable.GetRecord(Me.RecordUniqueId, True)

    End Function

    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page,BaseApplicationPage)
            End Get
        End Property

#End Region

#Region "Methods"

    '''  <summary>
    '''  LOAD DATA FROM THE DATASOURCE
    '''  
    '''  Control Developer can provide alternative datasources for the control.
    '''  If the control provides an alternative datasource then the control developer should
    '''  override the LoadData() method to LOAD DATA FROM THE DATASOURCE.
    '''  DataBind() will delegate call Me.DataSource.DataBind() when DataSource is set.
    '''  
    '''  If not overriden by Control developer then it will load the appropriate
    '''  record based on the RecordUniqueId specified in the UIRecordControl. 
    '''  If RecordUniqueId is nothing, then it will try to load the record from the
    '''  query string parameters.
    '''  </summary>
    Public Overridable Sub LoadData() 

        ' Load the data from the database into the DataSource for this record context.

        If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then

            ' Load the record based on the record id specified in the URL.
            
            Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
            
            ' An id kept in view state takes priority over the URL. The query string is then not
            ' read and the panel visibility is not changed.
            Return

        End If

        ' This is a Search/Query scenario. Let us find the record using the URL parameters.
        ' Get the filters for the current record
        
        Dim wc As WhereClause = Me.CreateWhereClause()
        
        ' Get the record panel for this control
        Dim showRecordPanel As System.Web.UI.WebControls.Panel
        showRecordPanel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel"), System.Web.UI.WebControls.Panel)
        
        If showRecordPanel IsNot Nothing Then
            showRecordPanel.Visible = True
        End If
        
        ' Check if wc is not Nothing which means that there IS a filter for the data to be loaded.  
        ' If wc.RunQuery is true then we create the record in the data source  
        ' Some filters which are used to load pages which do not load records will have this set to False
    
        If wc Is Nothing OrElse wc.RunQuery = False Then
            ' When there is no filter, a blank record is used and the panel is hidden. SaveData
            ' returns early while the panel is hidden, so this blank record is never saved.
            Me.DataSource = New PositionsRecord()
            
            'New record
            If showRecordPanel IsNot Nothing Then
                showRecordPanel.Visible = False
            End If
            Exit Sub
        End If
        
        ' Create an array of records based on a filter formed from URL parameters.
        ' There should only be one record in this array.

        Dim recs() As PositionsRecord = BasePositionsTable.GetRecords(wc, Nothing, 0, 2)

        ' When nothing matches, DataSource is not assigned here and keeps whatever value it
        ' already had. Only the panel is hidden.
        If recs.Length = 0 Then
            
            'New record
            ' If no record is returned then we make the control invisible and leave the DataSource
            ' null. When the developer calls DataBind then this control will set itself invisible.
            wc.RunQuery = False
            
            If showRecordPanel IsNot Nothing Then
                showRecordPanel.Visible = False
            End If
            Exit Sub
            
        Else
            
            ' The record is read again by its id rather than using recs(0) directly.
            Me.DataSource = BasePositionsTable.GetRecord(recs(0).GetID.ToXmlString(), True)
            
        End If
        
    End Sub

    '''  <summary>
    '''  BIND DATA TO ASP.NET CONTROLS
    '''  
    '''  This method will delegate the call to Me.DataSource.DataBind() when DataSource is set.
    '''  Otherwise, it will LOAD DATA FROM THE DATASOURCE by calling the LoadData() and then
    '''  DataBind() to bind the record data to ASP.NET controls.
    '''  </summary>
    Public Overrides Sub DataBind()

        ' The DataBind method binds the user interface controls to actual data from the
        ' record.  The LoadData must be called at least once before calling DataBind.
        ' The LoadData is separate from DataBind to allow the developer an
        ' opportunity to modify the data after it is loaded from the database
        ' but before it is placed into the user interface controls.  Subsequent
        ' calls to LoadData will be ignored until the PostBack cycle completes
        ' or the record is unloaded.

        MyBase.DataBind()

        ' Session-held control values are cleared even when there is no record to bind.
        Me.ClearControlsFromSession()

        ' With no record, the controls keep their previous contents and IsNewRecord is not
        ' touched.
        If DataSource Is Nothing Then
            Return
        End If

        ' Set data into user interface controls.
        Me.SetPhotoImage()
        Me.SetPhotoLabel()
        Me.SetTitle()
        Me.SetTitleLabel()

        ' See if the item has been created yet.

        Me.IsNewRecord = True

        ' IsNewRecord stays True unless the record exists in the database. The id is then stored
        ' in RecordUniqueId so that later postbacks, GetRecord and Delete can find the same
        ' record.
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If Not DataSource.GetID Is Nothing Then
                RecordUniqueId = DataSource.GetID.ToXmlString()
            End If
        End If
    
        Dim savedOnce As Boolean = False
    
    End Sub

    Public Overridable Sub SetPhotoImage()
    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
        
            
            ' Hover handlers are added only when the record has a photo. Without one the image is
            ' hidden, so no preview script is sent.
            Me.PhotoImage.Attributes.Add("onclick", "gPersist=true;")
            Me.PhotoImage.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
            Dim defaultTextDisplay As String = HttpUtility.HtmlEncode(BasePositionsTable.Photo.Name)
            If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                defaultTextDisplay = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
            End If
            
            ' The table, id and column names are passed encrypted, with the id URL-encoded before
            ' encryption. The quotes are backslash-escaped because the call is itself a string
            ' literal inside delayRolloverPopup.
            Me.PhotoImage.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Positions", True) & "\"", \""" & Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString), True) & "\"", \""" & Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(defaultTextDisplay.Substring(0, defaultTextDisplay.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
            Me.PhotoImage.ImageUrl = Me.DataSource.FormatImageUrl(BasePositionsTable.Photo, Me.Page.Encrypt("Positions", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100.0)
            Me.PhotoImage.Visible = True
        Else
            Me.PhotoImage.Visible = False
        End If
    End Sub
    
    Public Overridable Sub SetTitle()
    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
        
            Dim formattedValue As String = Me.DataSource.Format(BasePositionsTable.Title0)
                                           
            Me.Title.Text = formattedValue
        Else
            ' A record without a title shows the column's formatted default value.
            Me.Title.Text = BasePositionsTable.Title0.Format(BasePositionsTable.Title0.DefaultValue)
        End If
        ' Each call adds another subscription to TextChanged. Control_Load also attaches this same
        ' handler.
        AddHandler Me.Title.TextChanged, AddressOf Me.Title_TextChanged
    End Sub
    
    Public Overridable Sub SetPhotoLabel()
    
    End Sub
    
    Public Overridable Sub SetTitleLabel()
    
    End Sub
    
    '''  <summary>
    '''  Reset all the data on the webpage.
    '''  </summary>
    Public Overridable Sub ResetControl()
        
    End Sub
  
    <Obsolete("This method is obsolete. Use the EvaluateFormula controls on the page and the corresponding EvaluateFormula API instead.")> _
    Public Overridable Function EvaluateFormula(ByVal formula As String) As String

        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

    End Function
  
    <Obsolete("This method is obsolete. Use the EvaluateFormula controls on the page and the corresponding EvaluateFormula API instead.")> _
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

        Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)

    End Function

    ''' <summary>
    ''' Evaluates a Formula and replaces field references {<FIELD>} with values for the current record
    ''' </summary>
    ''' <param name="formula">Any formula with field references that need to be substituted</param>
    ''' <returns>A String containing the formated formula</returns>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

    End Function

    ''' <summary>
    ''' Evaluates a Formula and replaces field references {<FIELD>} with values for the current record
    ''' </summary>
    ''' <param name="formula">Any formula with field references that need to be substituted</param>
    ''' <returns>A String containing the formated formula</returns>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

    End Function

    ''' <summary>
    ''' Evaluates a Formula and replaces field references {<FIELD>} with values for the current record
    ''' </summary>
    ''' <param name="formula">Any formula with field references that need to be substituted</param>
    ''' <returns>A String containing the formated formula</returns>
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String

        Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

    End Function


    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String


        If e Is Nothing Then e = New FormulaEvaluator(Nothing)

        ' Any variables already held by a passed-in evaluator are discarded. Only the ones given
        ' in this call are visible to the formula.
        e.Variables.Clear()

        If (Not variables Is Nothing) Then
            Dim item As System.Collections.Generic.KeyValuePair(Of String, Object)
            For Each item In variables
                e.Variables.Add(item.Key, item.Value)
            Next
        End If

        If Not dataSourceForEvaluate Is Nothing Then
            e.DataSource = dataSourceForEvaluate
        Else
            e.DataSource = Me.DataSource
        End If

        e.CallingControl = Me

        Dim o As Object = e.Evaluate(formula)

        ' A formula that evaluates to Nothing yields an empty string rather than Nothing.
        If o Is Nothing Then
            Return ""
        End If

        If Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula has no Format( call of its own, so a
            ' value is never formatted twice. An empty formula with a format still gets formatted.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(o, format)
            End If
        End If
        Return o.ToString()

    End Function

    Public Overridable Sub RegisterPostback()

    End Sub

    Public Overridable Sub SaveData()

        ' Set the data into the record object from the UI controls.
        ' If the record cannot be found then exit.

        Me.LoadData()
        ' LoadData has just re-read the record. A hidden panel means no record was found or none
        ' was requested, so nothing is saved.
        Dim showRecordPanel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel"), System.Web.UI.WebControls.Panel)
        If Not IsNothing(showRecordPanel) AndAlso showRecordPanel.Visible = False Then
            Return
        End If

        If IsNothing(Me.DataSource) Then
           Return
        End If

        ' Validate the data before saving.
        Me.Validate()
        ' The UI values are copied onto the freshly loaded record, so only the fields read here
        ' are changed.
        Me.GetUIData()

        ' Save the record into the database.  If the record was pre-existing in the database
        ' and not changed by the user then this will return without saving anything.

        If Me.DataSource.IsAnyValueChanged Then
            ' Save runs only when a value differs. DataChanged and ResetData are set either way,
            ' so PreRender reloads and rebinds the control.
            Me.DataSource.Save()
        End If

        ' Tell the page data is changed, do any other data cleanup
        Me.DataChanged = True
        Me.ResetData = True

    End Sub

    Public Overridable Sub GetUIData()
    
        Me.GetPhoto()
        Me.GetTitle()
    End Sub

    Public Overridable Sub GetPhoto()
    
        ' The stored photo is replaced only when a file with a name and non-empty content was
        ' posted. An empty upload keeps the existing photo.
        If Me.Photo.PostedFile IsNot Nothing AndAlso Me.Photo.PostedFile.FileName.Length > 0 AndAlso Me.Photo.PostedFile.ContentLength > 0 Then
            Me.DataSource.Parse(BaseClasses.Utils.MiscUtils.GetFileContent(Me.Photo.PostedFile), BasePositionsTable.Photo)
        End If
    End Sub
    
    Public Overridable Sub GetTitle()
    
        ' The title is parsed on every save, even when the user did not change it.
        Me.DataSource.Parse(Me.Title.Text, BasePositionsTable.Title0)
    End Sub

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

        Dim isSearch As Boolean = False
        Dim doIdFilter As Boolean = False
        'populate any filter expression variables
        PositionsTable.Instance.InnerFilter = Nothing
        
        Dim wc As New WhereClause()
        
        ' Url parameters can never have blank values.
        Dim Positions_PKey As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Positions"))
        
        If Positions_PKey Is Nothing OrElse Positions_PKey.Trim = "" Then
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Positions"))
        End If
        
        'for InnerFilter
        HttpContext.Current.Session("QueryString in Edit-Positions") = Positions_PKey
        
        ' The key may arrive either as an XML key or as a plain id value. Both forms become an
        ' equality filter on ID0.
        If KeyValue.IsXmlKey(Positions_PKey) Then
            Dim pKey As KeyValue = KeyValue.XmlToKey(Positions_PKey)
            wc.iAND(BasePositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pKey.GetColumnValueString(BasePositionsTable.ID0))
        Else
            wc.iAND(BasePositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, Positions_PKey)
        End If

        Return wc

    End Function
    
  
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
    
        'populate any filter expression variables
        PositionsTable.Instance.InnerFilter = Nothing
        
        ' This overload adds no conditions, so the returned clause is empty.
        Dim wc As New WhereClause()
        Dim isSearch As Boolean = False
        Dim doDeepPeek As Boolean = False
        
        Dim appPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)

        Return wc
    End Function
    
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean

            ' HTML is not stripped by default.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, false)
    End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
        Dim newItem As String = ""
        Dim doDeepPeek As Boolean = False
        Dim nextnewline As Integer = -1
        Dim prevnewline As Integer = -1
        Dim foundText As Boolean = False

        If (stripHTML) Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' The search is case-insensitive under the current thread culture. foundIndex is -1 when
        ' the prefix does not occur at all, and 0 when resultItem starts with it.
        Dim foundIndex As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        'begin item found logic
        If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not foundIndex = 0) Then
            ' The separators and the escaped prefixText are joined into regex pattern text, so
            ' only the separators are read as pattern syntax. A match moves foundIndex to
            ' where the separator begins.
            Dim re As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If (re.IsMatch(resultItem)) Then
                foundIndex = re.Match(resultItem).Index
                doDeepPeek = True
            End If
            If foundIndex >= 0 AndAlso (resultItem(foundIndex) <> " ") Then
                Dim re1 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (re1.IsMatch(resultItem)) Then
                    foundIndex = re1.Match(resultItem).Index
                    doDeepPeek = True
                End If
            End If
        End If
        'end item found logic

        'began new item formating
        If ((foundIndex = 0) Or doDeepPeek Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
            If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                Dim re1 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso re1.IsMatch(resultItem)) Then
                    foundIndex = re1.Match(resultItem).Index
                    doDeepPeek = True
                End If
                ' Example: with a 30-character resultItem, foundIndex 5 and columnLength 40, the
                ' 25 characters from index 5 fit, so the rest of the string is taken as is. A
                ' longer tail is cut to whole words instead.
                If (Len(resultItem) - foundIndex <= columnLength) Then
                    If (foundIndex = 0) Then
                        newItem = resultItem
                    Else
                        newItem = resultItem.Substring(foundIndex)
                    End If
                Else
                    newItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex, (foundIndex + columnLength), BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                ' CInt rounds halves to the nearest even number, so a columnLength of 15 gives a
                ' halfwayPoint of 8 (7.5 rounds up), while 13 gives 6 (6.5 rounds down).
                Dim halfwayPoint As Integer = CInt(columnLength / 2)

                If (Len(resultItem) <= columnLength) Then
                    newItem = resultItem
                ElseIf (((foundIndex + Len(prefixText)) >= (Len(resultItem) - 1)) OrElse (Len(resultItem) - foundIndex) < halfwayPoint) Then
                    newItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf (foundIndex <= halfwayPoint) Then
                    newItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                Else
                    ' Otherwise the window is centred on the match: it starts halfwayPoint
                    ' characters before foundIndex and spans columnLength characters.
                    newItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - halfwayPoint, foundIndex - halfwayPoint + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                Dim re1 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' foundIndex moves to the first whitespace after the end of the match, or to the end of
                ' the string. The item then ends at the end of the matched word.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundIndex, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundIndex + 1) Else endOfMatch = foundIndex + 1
                If (re1.IsMatch(resultItem, endOfMatch)) Then
                    foundIndex = re1.Match(resultItem, endOfMatch).Index
                Else
                    foundIndex = resultItem.Length
                End If

                If (foundIndex > Len(resultItem)) Then
                    foundIndex = Len(resultItem)
                End If
                If (foundIndex <= columnLength) Then
                    newItem = resultItem.Substring(0, foundIndex)
                Else
                    newItem = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundIndex - columnLength, foundIndex, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If

            End If

            ' The window cut above may have dropped the prefix. Checking again here ensures every
            ' suggestion shown still contains what was typed.
            Dim matchIndex As Integer = newItem.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase) 'UI text may be different case

            'NOTE: It is guaranteed that prefixText is found in resultItem, but it is not guaranteed that it will be found in been extracted out newItem.
            'If not found, then skip the item.
            If (matchIndex < 0) Then
                Return False
            End If

            Dim newLineRegex As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            nextnewline = -1
            ' The line break is searched for only from the match onward, so text after the first
            ' newline following the match is dropped.
            If (newLineRegex.IsMatch(newItem, matchIndex)) Then
                nextnewline = newLineRegex.Match(newItem, matchIndex).Index
            End If

            If (nextnewline > -1) Then
                newItem = newItem.Substring(0, nextnewline)
            End If
            'truncate at newline
            Dim prevNewLineRegex As New System.Text.RegularExpressions.Regex("(\r\n|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            prevnewline = -1
            If (prevNewLineRegex.IsMatch(newItem, matchIndex)) Then
                prevnewline = prevNewLineRegex.Match(newItem, matchIndex).Index
            End If

            If (prevnewline > -1) Then
                ' The length of the matched break is skipped, so both "\r\n" and "\n" are removed
                ' and the item keeps only the line that holds the match.
                newItem = newItem.Substring(prevnewline + prevNewLineRegex.Match(newItem, matchIndex).Length)
            End If
            ' Empty results and duplicates already in resultList are not added. The function
            ' returns True only when this call added an item.
            If (Not String.IsNullOrEmpty(newItem) AndAlso Not resultList.Contains(newItem)) Then
                resultList.Add(newItem)
                foundText = True
            End If ' end newItem = "" check
        End If 'end foundIndex
        Return foundText
    End Function

    Public Overridable Sub Validate()

    End Sub
  
    Public Overridable Sub Delete()

        'Delete this record

        If Me.IsNewRecord Then
            'This is a new unsaved record. so no need to delete it.
            Return
        End If

        ' RecordUniqueId must hold an XML key, which is the form DataBind stores. New records are
        ' never deleted.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

        BasePositionsTable.DeleteRecord(pkValue)

    End Sub

#End Region

#Region "State Management"

    Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

    End Sub

    Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

    End Sub
    
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        
        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            ' IsNewRecord round-trips as the text "True" or "False". A blank or missing entry
            ' leaves the current value.
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        ' A blank or missing checksum leaves the current value in place.
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
        
    End Sub
    
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Event Handler Delegators"

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        ' The PreRender event occurs when the server control is about to be 
        ' rendered to the Page. By handling this event, Page and control 
        ' developers can perform any updates before the output is saved to the 
        ' response stream.

        Try
            ' Reloading and rebinding run inside one transaction. EndTransaction runs in Finally,
            ' so it is reached on both success and failure.
            BaseClasses.Utils.DbUtils.StartTransaction
            Me.RegisterPostback()

            ' The reload is skipped when the page already has an error, so the user's input stays
            ' on screen.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then

                ' Re-load the data, if necessary, since the page may be out of sync with
                ' the data if a change happened during PostBack processing.

                Me.LoadData()
                Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors are shown as a script alert and are not rethrown.
            BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            BaseClasses.Utils.DbUtils.EndTransaction
        End Try
    End Sub

    Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)


    End Sub

#End Region


End Class

#End Region

End Namespace
