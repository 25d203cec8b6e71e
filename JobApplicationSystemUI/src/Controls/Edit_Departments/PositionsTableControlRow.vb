#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses.Data

#End Region

Namespace Controls.Edit_Departments

#Region "Section 1: These changes will be lost if the code is regenerated."


''' <summary>
''' The PositionsTableControlRow control implements the 
''' user interface for the Positions table.
''' </summary>
Partial Public Class PositionsTableControlRow
	Inherits BasePositionsTableControlRow
		
	' The BaseApplicationRecordControl implements the LoadData, DataBind and other
	' methods to load and display the data in a table control.
		
End Class

#End Region
	
#Region "Section 2: Do not modify this section."

''' <summary>
''' Class PositionsTableControlRow.
''' </summary>
''' <remarks>
''' </remarks>
Public Class BasePositionsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl


		
#Region "Event Handlers"

    ''' <summary>
    ''' Binds to the EvaluateFormula overload whose signature matches the delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
 
  
		' To customize, override this method in PositionsTableControlRow.
    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles MyBase.Init

    End Sub
	
		' To customize, override this method in PositionsTableControlRow.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles MyBase.Load
    
        ' CheckedChanged is raised after Load on a postback, so attaching the handler here is
        ' early enough.
        AddHandler Me.SelectRow1.CheckedChanged, AddressOf SelectRow1_CheckedChanged

    End Sub

    ''' <summary>
    ''' An id that is Nothing, empty or only whitespace gives a new empty PositionsRecord instead of
    ''' a database read, so the row shows default values.
    ''' </summary>
    Public Overridable Sub LoadData()
    ' Read data from database. Returns an instance of PositionsRecord class that will be use to load the control.

      ' ** Setup the DataSource **
      ' Create an instance of the Table Control Row DataSource class if needed 
      ' Since this database operation is not expensive, we retrieve data 
      ' during each PostBack, even if the data has already been stored in ViewState.
      If (Not RecordUniqueId Is Nothing) AndAlso (RecordUniqueId.Trim <> "") Then
      Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
      Else
            ' Create an instance representing null record
            Me.DataSource = New JobApplicationSystem.Business.PositionsRecord()
      End If
    End Sub


    Public Overrides Sub DataBind()
      ' The DataBind method binds the user interface controls to actual data
      ' from the DataSource. 

      ' The BaseRecordControl base class implements the DataBind method
      ' to bind NOT-MTM columns to the user interface controls.
			MyBase.DataBind()
                        
      Me.ClearControlsFromSession()
    
      ' Make sure that the DataSource is initialized.
      If Me.DataSource Is Nothing Then
        ' Without a record, IsNewRecord, RecordUniqueId and the checkbox script are left as they
        ' were.
        Return
      End If
			Me.SetPhoto1()
			Me.SetTitle1()
			Me.SetTitleLabel()


      ' A row counts as new unless its record has been created in the database. Delete relies on
      ' this flag.
      Me.IsNewRecord = True
			' Check to see if the record is created, i.e. it is an existing record.
			If Me.DataSource.IsCreated Then
				Me.IsNewRecord = False
				' Setting the record unique id from DataSource if record in the not new
        If Not (Me.DataSource.GetID Is Nothing) Then 
					' Stored as an XML string because Delete turns it back into a key with
					' KeyValue.XmlToKey.
					Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
        End If


      End If

      Dim wasDecrypted As Boolean = False

    ' Runs last so RecordUniqueId already holds the key taken from DataSource above. Registering
    ' earlier would put a stale or empty key into the checkbox script.
    RegisterRowForHiddenVariableSelection()

    End Sub

    Public Overridable Sub RegisterRowForHiddenVariableSelection()

        Dim aspDepartmentsRecordControl As JobApplicationSystem.UI.Controls.Edit_Departments.DepartmentsRecordControl = _
            CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Page, "DepartmentsRecordControl"),  _
            JobApplicationSystem.UI.Controls.Edit_Departments.DepartmentsRecordControl)
        Dim ParentMTMRecordUniqueId as String = ""
        ' The department key is filled in only for a department that exists in the database. For a
        ' new department it stays an empty string.
        If Not(IsNothing(aspDepartmentsRecordControl)) AndAlso Not(IsNothing(aspDepartmentsRecordControl.GetRecord())) AndAlso aspDepartmentsRecordControl.GetRecord().IsCreated = true
            ' Get the id so that it will be placed in the hidden variables	
            ParentMTMRecordUniqueId = aspDepartmentsRecordControl.GetRecord().GetID.ToXmlString()
        End If

        ' This row must sit inside a PositionsTableControl that holds both hidden inputs, because
        ' their ClientIDs are read without a null check.
        Dim PositionsTable As PositionsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), PositionsTableControl)
				Dim _AddValuesPositionsTableControl As HtmlInputHidden = CType(PositionsTable.FindControl("_AddValuesPositionsTableControl"), HtmlInputHidden)
				Dim _RemoveValuesPositionsTableControl As HtmlInputHidden = CType(PositionsTable.FindControl("_RemoveValuesPositionsTableControl"), HtmlInputHidden)

        ' The value handed to AddRemoveValuesForMTM joins this row's key and the department's key
        ' with a semicolon. When the department is not yet saved, the second part is empty and the
        ' value ends in ";".
        Me.SelectRow1.Attributes("onclick") = "AddRemoveValuesForMTM('" + Me.SelectRow1.ClientID + "','" + _
        _AddValuesPositionsTableControl.ClientID + "','" + _RemoveValuesPositionsTableControl.ClientID + "', '" + _
        Me.RecordUniqueId + ";" + ParentMTMRecordUniqueId + "');"

    End Sub


    Public Overridable Sub SetPhoto1()

				' Set the image
        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, JobApplicationSystem.Business.BasePositionsRecord).PhotoSpecified Then
					Me.Photo1.Attributes.Add("onclick", "gPersist=true;")
					Me.Photo1.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
					' The fallback text is the HTML-encoded name of the Photo column.
					Dim defaultImage1Text As String = HttpUtility.HtmlEncode(JobApplicationSystem.Business.PositionsTable.Photo.Name)
          If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%" + "ISD_DEFAULT" + "%")
            defaultImage1Text = HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
          End If
				' The table name, column name and record id are encrypted before going into the
				' script. The id is URL-encoded first.
				Me.Photo1.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" + Page.Encrypt("Positions", True) + "\"", \""" + Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString), True) + "\"", \""" + Page.Encrypt("Photo", True) + "\"", \""" + BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(defaultImage1Text.Substring(0, defaultImage1Text.Length)) + "\"", \""" + Page.GetResourceValue("Btn:Close", "JobApplicationSystem") + "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
				' The image URL carries the same encrypted table and column names, with the key in
				' XML form.
				Me.Photo1.ImageUrl = Me.DataSource.FormatImageUrl(JobApplicationSystem.Business.PositionsTable.Photo, Page.Encrypt("Positions", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True),100)
					Me.Photo1.Visible = True
            Else
                ' Without a photo the image is hidden and gets no hover handlers.
                Me.Photo1.Visible = False
            End If

    End Sub
    Public Overridable Sub SetTitle1()

				' Set the text
        If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, JobApplicationSystem.Business.BasePositionsRecord).Title0Specified Then
                Dim textTitle1 As String = Me.DataSource.Format(JobApplicationSystem.Business.PositionsTable.Title0)
                ' A Literal writes its Text unescaped, so the title is HTML-encoded here.
                textTitle1 = HttpUtility.HtmlEncode(textTitle1)
                Me.Title1.Text = textTitle1
            Else
                ' With no title on the record, the column's default value is formatted and shown
                ' instead.
                Me.Title1.Text = JobApplicationSystem.Business.PositionsTable.Title0.Format(JobApplicationSystem.Business.PositionsTable.Title0.DefaultValue)
            End If
					' Empty or whitespace-only text becomes a non-breaking space so the cell still
					' renders content.
					If Me.Title1.Text Is Nothing OrElse Me.Title1.Text.Trim = "" Then
            Me.Title1.Text = "&nbsp;"
          End If

    End Sub
    Public Overridable Sub SetTitleLabel()

    End Sub

    Public Overloads Overridable Function EvaluateFormula( _
        formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, _
        format As String, variables As System.Collections.Generic.IDictionary(Of String, Object),  _
        includeDS As Boolean, e As FormulaEvaluator) As String

      ' A caller may pass its own evaluator. Its variables are cleared first, so nothing carries
      ' over from an earlier call.
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If
      
      e.Variables.Clear()
      If (Not variables Is Nothing) Then
        Dim enumerator As  System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) =  variables.GetEnumerator()
        While enumerator.MoveNext
          e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
        End While
      End If

      ' Without a record argument, the formula is evaluated against this row's DataSource.
      If dataSourceForEvaluate Is Nothing Then
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If
      e.CallingControl = Me
      
      Dim result As Object  = e.Evaluate(formula)      
      ' A null result gives an empty string, never Nothing.
      If result Is Nothing Then
        Return ""
      End If

      ' The format is applied only when the formula does not format itself. For example, with
      ' format "C" a formula containing "Format(" returns its result as is, while a formula
      ' without it is passed through Format.
      If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 
          Return Data.BaseFormulaUtilsGEN.Format(result, format)
        End If
      End If

      Return result.ToString()

    End Function

        ''' <summary>
        ''' The shorter overloads fill in defaults. includeDS is True unless given, and a missing
        ''' data source, format, variables or evaluator is passed as Nothing.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula( _
                formula As String,  _
                dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
                format As String,  _
                variables As System.Collections.Generic.IDictionary(Of String, Object),  _
                includeDS As Boolean) As String

            Return EvaluateFormula(formula, _
                    dataSourceForEvaluate, _
                    format, _
                    variables, _
                    includeDS, _
                    Nothing)

        End Function

        Public Overloads Overridable Function EvaluateFormula( _
                formula As String,  _
                dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
                format As String,  _
                variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

            Return EvaluateFormula(formula, _
                    dataSourceForEvaluate, _
                    format, _
                    variables, _
                    True, _
                    Nothing)

        End Function

        Public Overloads Overridable Function EvaluateFormula( _
                ByVal formula As String,  _
                ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
                ByVal format As String) As String

            Return EvaluateFormula(formula, _
                    dataSourceForEvaluate, _
                    format, _
                    Nothing, _
                    True, _
                    Nothing)

        End Function


        Public Overloads Overridable Function EvaluateFormula( _
                formula As String,  _
                dataSourceForEvaluate As BaseClasses.Data.BaseRecord,  _
                variables As System.Collections.Generic.IDictionary(Of String, Object),  _
                e As FormulaEvaluator) As String

            Return EvaluateFormula(formula,  _
                    dataSourceForEvaluate,  _
                    Nothing,  _
                    variables,  _
                    True,  _
                    e)

        End Function

        Public Overloads Overridable Function EvaluateFormula( _
                formula As String,  _
                dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String

            Return EvaluateFormula(formula,  _
                    dataSourceForEvaluate,  _
                    Nothing, _
                    Nothing, _
                    True,  _
                    Nothing)

        End Function

        Public Overloads Overridable Function EvaluateFormula( _
                formula As String,  _
                includeDS As Boolean) As String

            Return EvaluateFormula(formula,  _
                    Nothing,  _
                    Nothing, _
                    Nothing,  _
                    includeDS,  _
                    Nothing)

        End Function

        Public Overloads Overridable Function EvaluateFormula( _
               ByVal formula As String) As String

            Return EvaluateFormula(formula,  _
                    Nothing,  _
                    Nothing, _
                    Nothing,  _
                    True,  _
                    Nothing)

        End Function

        Public Overridable Sub RegisterPostback()

        End Sub


        Public Overridable Sub SaveData()
      ' Save Record to database

      ' 1. Load the existing record from the database. Since we save the entire record, this ensures 
      ' that fields that are not displayed are also properly initialized.
        Me.LoadData()
      
      ' 2. Validate the data.  Override in PositionsTableControlRow to add custom validation.
        Me.Validate()

      ' 3. Set the values in the record with data from UI controls.  Action in PositionsTableControlRow.GetUIData
        Me.GetUIData()
      
      ' 4. Save in the database.
      ' We should not save the record if the data did not change.  This
      ' will save a database hit and avoid triggering any database triggers.
        If Me.DataSource.IsAnyValueChanged Then
					' Save record to database but do not commit.
					' Auto generated ids are available after saving for use by child (dependent) records.
          Me.DataSource.Save()
          ' The parent table is told to reload only when a value actually changed and was saved.
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), JobApplicationSystem.UI.Controls.Edit_Departments.PositionsTableControl).DataChanged = True
          CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), JobApplicationSystem.UI.Controls.Edit_Departments.PositionsTableControl).ResetData = True
        End If
        ' These flags are set even when nothing changed, so PreRender still reloads and rebinds
        ' the row after every save.
        Me.DataChanged = True
        Me.ResetData = True
         
    End Sub


    Public Overridable Sub GetUIData()
				' Title1 is a Literal, so no value is read back from it.
				Me.GetTitle1()
    End Sub




    Public Overridable Sub GetTitle1()

    End Sub


    
    ' Create the exact Where Clause to select this record from the database
    ' and only this record.
    Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause

			' By default, this method is not implemented because typically you should not
			' search for the record the user is trying to delete.  This helps prevent 
			' the user from accidentally deleting more than the one record.
        Dim hasFiltersDepartmentsRecordControl As Boolean = False
        Dim hasFiltersPositionsTableControl As Boolean = False

        Return Nothing
     
    End Function


    ' Validate method.
    ' The Validate method is invoked to validate the data entered by the user before the data is saved.
    Public Overridable Sub Validate()

			' By default, this Validate method has no fields to validate.  
			' Add any additional custom validation in PositionsTableControlRow.Validate.

    End Sub


    ' Remove record from database
    Public Overridable Sub Delete()

      ' A new record has no key in the database, so there is nothing to delete.
      If Me.IsNewRecord Then
        Return
      End If

      ' Get the key for this record from the RecordUniqueId property.
      Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      BasePositionsTable.DeleteRecord(pk)

				' The parent table is flagged so it reloads without the deleted row.
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), JobApplicationSystem.UI.Controls.Edit_Departments.PositionsTableControl).DataChanged = True
				CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "PositionsTableControl"), JobApplicationSystem.UI.Controls.Edit_Departments.PositionsTableControl).ResetData = True
		
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles MyBase.PreRender


      ' The transaction is always ended in Finally, and any exception is shown as a browser alert
      ' rather than thrown.
      Try
            BaseClasses.Utils.DbUtils.StartTransaction()
        Me.RegisterPostback()

        ' Data is reloaded only when no error is on the page. After a failed save the user's input
        ' stays on screen instead of being overwritten from the database.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then     
          ' Load data from the database
          Me.LoadData()
          
          ' Populate all the controls for the page.
          ' The DataBind method binds the user interface controls to actual data
          ' from the DataSource. 
          Me.DataBind()
        End If

      Catch ex As Exception
        ' Report the error message to the end user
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
    ' Load View State into the ColumnList
      MyBase.LoadViewState(savedState)
      
      ' IsNewRecord is stored as "True" or "False". A missing or blank entry leaves the current
      ' value.
      Dim isNewRecordStr As String = CType(Me.ViewState("IsNewRecord"), String)
			If isNewRecordStr IsNot Nothing AndAlso isNewRecordStr.Trim <> "" Then
				Me.IsNewRecord = Boolean.Parse(isNewRecordStr)
            End If
            
      Dim checkSumStr As String = CType(Me.ViewState("CheckSum"), String)
			If checkSumStr IsNot Nothing AndAlso checkSumStr.Trim <> "" Then
				Me.CheckSum = checkSumStr
      End If
      
    End Sub


    ''' <summary>
    ''' Values go into ViewState before the base call so they are part of the state it saves.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
    ' Save the ColumnList to view state
      Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      Me.ViewState("CheckSum") = Me.CheckSum
        
        Return MyBase.SaveViewState()
    End Function

    Protected Overridable Sub SelectRow1_CheckedChanged(sender As Object, args As EventArgs)
      ' Session.Add replaces an existing value, so repeated changes leave a single "True" entry.
      ' Nothing in this class removes it.
      HttpContext.Current.Session.Add("SelectRow1DataChanged", "True")
    End Sub

    Public Overridable Property PreviousUIData() As Hashtable

        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property
    
    Private _PreviousUIData As Hashtable = New Hashtable
    
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Kept in ViewState so the record key survives postbacks. It holds the key in XML form.
    ''' </summary>
    Public Property RecordUniqueId() As String
    ' '' Returns the unique id for this record. It can be passed in the query string 
    ' '' in multiple record editing as in <EditRecord.aspx?Positions={RecordUniqueId}>
        Get
            Return CType(Me.ViewState("BasePositionsTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BasePositionsTableControlRow_Rec") = value
        End Set
    End Property

    
    
    ''' <summary>
    ''' Shadows the base DataSource with the typed record. It reads and writes the same _DataSource
    ''' field.
    ''' </summary>
    Public Shadows Property DataSource() As JobApplicationSystem.Business.PositionsRecord
        Get
            Return CType(Me._DataSource, JobApplicationSystem.Business.PositionsRecord)
        End Get
        Set(ByVal value As JobApplicationSystem.Business.PositionsRecord)
            Me._DataSource = value
        End Set
    End Property
    
    ' Example: CheckSum="{Check Box1.Checked}=True"
    ' Multiple columns may be used: CheckSum="{Check Box1.Checked}=True;{Text Box1.Text}=FirstChoice"
    Private _checkSum As string 
 ''' <summary>
 ''' Round-tripped through ViewState. A blank saved value is not restored.
 ''' </summary>
 Public Overridable Property CheckSum() As String
        Get
            Return _checkSum
        End Get
        Set(ByVal value As String)
            _checkSum = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return Me._PageIndex
        End Get
        Set(ByVal value As Integer)
            Me._PageIndex = value
        End Set
    End Property

    Private _PageIndex As Integer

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
		''' Shortcut to the 'Photo1' control.
		''' </summary>
		''' <remarks>
		''' If you are getting the 'Photo1 is not a member of ASP.edit_departments_aspx' error, it is 
		''' because you have changed the ID of the UI control.  You must regenerate the base classes from the code 
		''' generator.
		''' </remarks>
    Public ReadOnly Property Photo1() As System.Web.UI.WebControls.Image
            Get
                ' Each access searches this row's control tree again, so the ID must match the
                ' markup.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo1"), System.Web.UI.WebControls.Image)
            End Get
    End Property

		''' <summary>
		''' Shortcut to the 'SelectRow1' control.
		''' </summary>
		''' <remarks>
		''' If you are getting the 'SelectRow1 is not a member of ASP.edit_departments_aspx' error, it is 
		''' because you have changed the ID of the UI control.  You must regenerate the base classes from the code 
		''' generator.
		''' </remarks>
    Public ReadOnly Property SelectRow1() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow1"), System.Web.UI.WebControls.CheckBox)
            End Get
    End Property

		''' <summary>
		''' Shortcut to the 'Title1' control.
		''' </summary>
		''' <remarks>
		''' If you are getting the 'Title1 is not a member of ASP.edit_departments_aspx' error, it is 
		''' because you have changed the ID of the UI control.  You must regenerate the base classes from the code 
		''' generator.
		''' </remarks>
    Public ReadOnly Property Title1() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.Literal)
            End Get
    End Property

		''' <summary>
		''' Shortcut to the 'TitleLabel' control.
		''' </summary>
		''' <remarks>
		''' If you are getting the 'TitleLabel is not a member of ASP.edit_departments_aspx' error, it is 
		''' because you have changed the ID of the UI control.  You must regenerate the base classes from the code 
		''' generator.
		''' </remarks>
    Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
            End Get
    End Property

#End Region

#Region "Data Properties"

    ' To customize, override this method in PositionsTableControlRow.
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, _
            bEncrypt As Boolean) As String

        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

    End Function

    ' To customize, override this method in PositionsTableControlRow.
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, _
            bEncrypt As Boolean, includeSession as Boolean) As String

        If Not includeSession Then
            Return EvaluateExpressions(url, arg, bEncrypt, False)
        End If
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)

    End Function
    
    ' To customize, override this method in PositionsTableControlRow.
    Public Overrides Function EvaluateExpressions(url As String, _
            arg As String, bEncrypt As Boolean) As String

        ' Errors from GetRecord are ignored here. A missing record only fails when the URL
        ' contains "{", so plain URLs still evaluate.
        Dim rec As JobApplicationSystem.Business.PositionsRecord = Nothing
        Try
          rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso _
             url.IndexOf("{") >= 0 Then
          ' Note: we will try to instantiate the record one more time when we call 
          ' EvaluateExpressions for the Page (or NamingContainer)  
          Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ' To customize, override this method in PositionsTableControlRow.
    Public Overrides Function EvaluateExpressions(url As String, _
          arg As String, bEncrypt As Boolean, includeSession as Boolean) As String

        Dim rec As JobApplicationSystem.Business.PositionsRecord = Nothing
        Try
          rec = Me.GetRecord()
        Catch ex As Exception
        End Try
        If rec Is Nothing AndAlso _
             url.IndexOf("{") >= 0 Then
          ' Note: we will try to instantiate the record one more time when we call 
          ' EvaluateExpressions for the Page (or NamingContainer)  
          Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
				' When includeSession is False, the five-argument overload is called with False.
				' Otherwise the four-argument one is used.
				If includeSession
				  Return EvaluateExpressions(url, arg, rec, bEncrypt)
				Else
				  Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
				End If
    End Function

    ''' <summary>
    ''' Prefers the loaded DataSource, then a fresh read by id, and throws with neither. Unlike
    ''' LoadData, an empty id is not treated as missing.
    ''' </summary>
    Public Overridable Function GetRecord() As JobApplicationSystem.Business.PositionsRecord

        If Not Me.DataSource Is Nothing Then
            Return CType(Me.DataSource, JobApplicationSystem.Business.PositionsRecord)
      End If
      
      If Not Me.RecordUniqueId Is Nothing Then
        Return JobApplicationSystem.Business.BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

    End Function

    ''' <summary>
    ''' The cast throws if the hosting page does not derive from BaseApplicationPage.
    ''' </summary>
    Public ReadOnly Property Page() As BaseApplicationPage
        Get
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region

End Class

#End Region

End Namespace
