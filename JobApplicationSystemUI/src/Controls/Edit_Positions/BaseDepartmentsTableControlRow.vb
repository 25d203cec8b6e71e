' Displays and saves one Departments row inside the departments table on the positions edit page.
' LoadData picks a record by the view-state key RecordUniqueId, or a blank DepartmentsRecord when
' there is no key. DataBind fills the name literal and the photo image from that record and
' records whether the row is new. It also wires the select checkbox's client onclick to the parent
' table's hidden add and remove fields, passing a "rowId;positionId" pair. PreRender reloads and
' rebinds inside a transaction when the page is refreshed or data has changed, and SaveData and
' Delete write through BaseDepartmentsTable and flag the parent table to reload.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic


Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Edit_Positions

#Region "Section 1: Do not modify this section."

Public Class BaseDepartmentsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl

        ''' <summary>
        ''' Exposes this row's EvaluateFormula as a delegate value. It binds to the overload whose
        ''' signature matches the delegate type, so it can be handed to data-source code that takes
        ''' one.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
  
#End Region

#Region "Section 2: You may modify the following section."

    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        ' The handler is attached on every Load, so each postback routes the checkbox's
        ' CheckedChanged event to SelectRow1_CheckedChanged.
        AddHandler SelectRow1.CheckedChanged, AddressOf SelectRow1_CheckedChanged
    End Sub

    ''' <summary>
    ''' A RecordUniqueId that is not blank means an existing row, which is fetched by that key. A
    ''' key that is Nothing or only whitespace falls through to a new, unsaved DepartmentsRecord.
    ''' </summary>
    Public Overridable Sub LoadData()
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
          Me.DataSource = BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
          Return
        End If
        Me.DataSource = New DepartmentsRecord()
    End Sub

    Public Overrides Sub DataBind()
        MyBase.DataBind()

        ' Values kept in session for this row are cleared before fresh record values are bound.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            ' With no data source, the fields keep whatever they already held and RecordUniqueId
            ' is not refreshed.
            Return
        End If

        ' Call method to populate field Name
        Me.SetName()
        ' Call method to populate field NameLabel
        Me.SetNameLabel()
        ' Call method to populate field Photo1
        Me.SetPhoto1()

        ' The row defaults to new. Only a record with IsCreated set flips it to False and
        ' refreshes RecordUniqueId with the ID in XML form, the same string that LoadData and
        ' Delete later parse back.
        Me.IsNewRecord = True

        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            If Me.DataSource.GetID IsNot Nothing Then
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If

        Dim pageControls As Boolean = False

        ' This must run after RecordUniqueId is refreshed above, because the onclick script embeds
        ' that key.
        RegisterRowForHiddenVariableSelection()

    End Sub

    ''' <summary>
    ''' Builds the script that runs when the select checkbox is clicked. For example, a row key "A"
    ''' and a positions key "B" produce the argument 'A;B'. When no created positions record is
    ''' found, the second part is empty, giving 'A;'.
    ''' </summary>
    Public Overridable Sub RegisterRowForHiddenVariableSelection()

        Dim addValues As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim tableControl As DepartmentsTableControl
        Dim positionsRecId As String
        ' Searches the whole page recursively, not just this row, for the positions record
        ' control.
        Dim positionsControl As PositionsRecordControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "PositionsRecordControl"), PositionsRecordControl)
        positionsRecId = ""
        If Not IsNothing(positionsControl) AndAlso Not IsNothing(positionsControl.GetRecord()) AndAlso positionsControl.GetRecord().IsCreated Then
            positionsRecId = positionsControl.GetRecord().GetID.ToXmlString()
        End If

        ' The row is expected to sit inside a DepartmentsTableControl that holds both hidden
        ' fields, since their ClientIDs are read directly below.
        tableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl)
        addValues = CType(tableControl.FindControl("_AddValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)
        Dim removeValues As System.Web.UI.HtmlControls.HtmlInputHidden = CType(tableControl.FindControl("_RemoveValuesDepartmentsTableControl"), System.Web.UI.HtmlControls.HtmlInputHidden)

            SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" & SelectRow1.ClientID & "','" & addValues.ClientID & "','" & removeValues.ClientID & "', '" & Me.RecordUniqueId & ";" & positionsRecId & "');"

        End Sub

    ''' <summary>
    ''' Stored names are formatted by the column and then HTML-encoded. A missing name shows the
    ''' column's default value formatted the same way. A blank result becomes "&amp;nbsp;" so the
    ''' cell still renders content.
    ''' </summary>
    Public Overridable Sub SetName()
    
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.NameSpecified Then
            Dim formattedValue As String = Me.DataSource.Format(BaseDepartmentsTable.Name)
            formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
            Me.Name.Text = formattedValue
        Else
            Me.Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
        End If
        If Me.Name.Text Is Nothing OrElse Me.Name.Text.Trim =  "" Then
            Me.Name.Text = "&nbsp;"
        End If
    End Sub

    ''' <summary>
    ''' The image appears only when the record has a photo; otherwise it is hidden. On hover, the
    ''' mouse position is saved and, after a 500 ms delay, a popup calls PageMethods.GetImage. That
    ''' call receives the encrypted table name, the URL-encoded then encrypted record ID, the
    ''' encrypted column name, the title and the localized close-button caption.
    ''' </summary>
    Public Overridable Sub SetPhoto1()
    
        If Not (Me.DataSource Is Nothing) AndAlso Me.DataSource.PhotoSpecified Then
            Photo1.Attributes.Add("onclick", "gPersist=true;")
          
              Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")

            Dim photoTitleStr As String = System.Web.HttpUtility.HtmlEncode(BaseDepartmentsTable.Photo.Name)
            If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                photoTitleStr = System.Web.HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
            End If
            Photo1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Departments", True) & "\"", \""" & Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) & "\"", \""" & Page.Encrypt("Photo", True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(photoTitleStr.Substring(0, photoTitleStr.Length)) & "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")


            ' The image URL is built by the record from the encrypted table name, the encrypted
            ' column name and the encrypted XML form of its key.
            Photo1.ImageUrl = Me.DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Page.Encrypt("Departments", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
          
            Me.Photo1.Visible = True
          
        Else
            Me.Photo1.Visible = False
          
        End If
    End Sub

    ''' <summary>
    ''' Nothing is set here, so NameLabel shows whatever its markup provides.
    ''' </summary>
    Public Overridable Sub SetNameLabel()
      
    End Sub

    ''' <summary>
    ''' This is the full overload that every shorter EvaluateFormula overload ends in. A supplied
    ''' evaluator is reused, and one is created when none is given. The data source falls back to
    ''' this row's DataSource. A Nothing result yields "". A non-empty format is applied only when
    ''' the formula does not itself contain "Format(": a formula without it is formatted here, while
    ''' one containing it returns the evaluator's text unchanged.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String,
                       ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If

        ' Clearing first means a reused evaluator carries no variables over from an earlier call.
        e.Variables.Clear()
        If (Not variables Is Nothing) Then
            Dim vEnum As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            While vEnum.MoveNext
                e.Variables.Add(vEnum.Current.Key, vEnum.Current.Value)
            End While
        End If
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me

        Dim o As Object = e.Evaluate(formula)
        If (o Is Nothing) Then
            Return ""
        End If
        If Not String.IsNullOrEmpty(format) Then
            ' An empty formula with a format still goes through BaseFormulaUtilsGEN.Format.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(o, format)
            End If
        End If

        Return o.ToString
    End Function

    ''' <summary>
    ''' Each shorter overload fills its missing arguments with Nothing and sets includeDS to True
    ''' unless it is passed, then calls the six-argument version.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String,
                       ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String,
              ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord,
            ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Sub RegisterPostback()
    
    End Sub


    ''' <summary>
    ''' Reloads the record, validates it and pulls the UI values into it. It saves only when a value
    ''' changed, and only then flags the parent table to reload. This row's own DataChanged and
    ''' ResetData are set either way, so PreRender rebinds it.
    ''' </summary>
    Public Overridable Sub SaveData()
        ' Changes are applied to a record freshly fetched by RecordUniqueId, or to a new record
        ' when the key is blank.
        LoadData()

        Me.Validate()

            Me.GetUIData()

            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                'save case
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True
            End If
            DataChanged = True
            ResetData = True
    End Sub

    ''' <summary>
    ''' Only the name is gathered, and GetName is empty here, so without an override no form values
    ''' reach the record.
    ''' </summary>
    Public Overridable Sub GetUIData()
        Me.GetName()
    End Sub

    Public Overridable Sub GetName()
        'To be overridden in the inheriting class.
    End Sub

    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        Dim isSearchCriteriaSet As Boolean = False
        Dim isValueSelected As Boolean = False

        Return Nothing

    End Function

    Public Overridable Sub Validate()
    
    End Sub

    ''' <summary>
    ''' A new row has no stored record, so nothing is deleted. Otherwise the XML key in
    ''' RecordUniqueId is parsed back into a KeyValue, the record is deleted, and the parent table
    ''' is flagged to reload.
    ''' </summary>
    Public Overridable Sub Delete()
    
        If Me.IsNewRecord() Then
            Return
        End If

        Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(Me.RecordUniqueId)

        BaseDepartmentsTable.DeleteRecord(pkValue)

            'delete case
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl).ResetData = True
    End Sub

    ''' <summary>
    ''' The row is rebound only when the page has no error and the page was refreshed or a flag is
    ''' set. Any exception becomes a JavaScript alert showing its message. EndTransaction runs in
    ''' Finally whether or not the work failed.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            BaseClasses.Utils.DbUtils.StartTransaction()
            Me.RegisterPostback()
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

    ''' <summary>
    ''' Restores the IsNewRecord and CheckSum values written by SaveViewState. Missing or blank
    ''' entries leave the current values alone. Boolean.Parse reads the "True" or "False" text
    ''' produced by ToString.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
    End Sub

    ''' <summary>
    ''' The entries are written before the base call so they are part of the state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function

    ''' <summary>
    ''' Starts as an empty table rather than Nothing.
    ''' </summary>
    Private _PreviousUIData As System.Collections.Hashtable = New System.Collections.Hashtable()
    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property

    ''' <summary>
    ''' Session.Add replaces any earlier value under this key, so the flag stays a single "True"
    ''' however often the box changes.
    ''' </summary>
    Protected Overridable Sub SelectRow1_CheckedChanged(ByVal sender As Object, ByVal args As System.EventArgs) 

        System.Web.HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
    End Sub


  
#End Region

#Region "Section 3: Do not modify this section."

  ''' <summary>
  ''' Kept in view state so the row's key survives postbacks. It holds the record ID in XML string
  ''' form.
  ''' </summary>
  Public Property RecordUniqueId() As String
    Get
      Return CType(Me.ViewState("BaseDepartmentsTableControlRow_Rec"), String)
    End Get
    Set(ByVal value As String)
      Me.ViewState("BaseDepartmentsTableControlRow_Rec") = value
    End Set
  End Property

  ''' <summary>
  ''' A typed view over the base _DataSource field. The cast makes the getter throw if that field
  ''' holds some other record type.
  ''' </summary>
  Public Overloads Property DataSource() As DepartmentsRecord
    Get
      Return CType(Me._DataSource, DepartmentsRecord)
    End Get
    Set(ByVal value As DepartmentsRecord)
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


#Region "Helper Properties"
  
  ''' <summary>
  ''' Each helper property searches this row's children recursively on every access.
  ''' </summary>
  Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.Literal)
    End Get
  End Property

  Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
    End Get
  End Property

  Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), System.Web.UI.WebControls.Image)
    End Get
  End Property

  Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
    Get
      Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
    End Get
  End Property

  ''' <summary>
  ''' Expression evaluation is handed to the page with this row as the context.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function

  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function

  ''' <summary>
  ''' A failure in GetRecord is swallowed. A missing record matters only when the URL contains "{".
  ''' For example, "a.aspx" still evaluates, while a URL containing "{" throws the localized error.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
    Dim rec As DepartmentsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch ex As Exception
    End Try
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If

    Return EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function

  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Dim rec As DepartmentsRecord = Nothing
    Try
      rec = Me.GetRecord()
    Catch ex As Exception
    End Try
    If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
    End If
    ' When includeSession is False, the overload that takes an explicit False is chosen.
    If includeSession Then
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    Else
        Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End If
  End Function

  ''' <summary>
  ''' Prefers the bound DataSource, then a lookup by RecordUniqueId, and throws a localized error
  ''' when neither is available.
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

  ''' <summary>
  ''' The hosting page must derive from BaseApplicationPage, or this cast throws.
  ''' </summary>
  Public ReadOnly Property Page() As BaseApplicationPage
    Get
      Return CType(MyBase.Page, BaseApplicationPage)
    End Get
  End Property

#End Region

#End Region

End Class

End Namespace
