' Shows one read-only row of employment history data (applicant, employer location and employer
' name) inside a parent table control, and lets the user open that record's detail page. The row
' remembers its record by an XML key string kept in ViewState. LoadData uses that key to fetch the
' record, or creates an empty one, into DataSource. DataBind then renders each field and records
' whether the row is new. PreRender reloads and rebinds whenever the page signals a refresh or
' change, and save or delete flags the parent table so it reloads too. Redirect URLs have their
' {...} placeholders resolved against this row's record through ModifyRedirectUrl and
' EvaluateExpressions, which fail only when a placeholder is present and no record can be found.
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
Imports System.Web.Security
Imports System.Drawing
'
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business

#End Region

  
Namespace Controls.Show_EmploymentHistory_Table_Mobile

#Region "Section 1: Do not modify this section."

Public Class BaseEmploymentHistoryTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
#End Region

#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Delegate bound to the EvaluateFormula overload whose parameters match the delegate type, so
    ''' data source code can call back into this row's formula evaluation.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula

    	Public Overridable Property PreviousUIData() As Collections.Hashtable
			Get					
				Return Me._PreviousUIData
			End Get
			Set(ByVal value As Collections.Hashtable)
				Me._PreviousUIData = value
			End Set
		End Property

   	
	Private _PreviousUIData As Collections.Hashtable = New Collections.Hashtable

	'Get or set unique record identifier.
    	Public Property RecordUniqueId() As String
        Get
            ' Kept in ViewState rather than a field so the key survives postbacks; LoadData,
            ' Delete and GetRecord all depend on it being restored before they run.
            Return CType(ViewState("BaseEmploymentHistoryTableControlRow_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseEmploymentHistoryTableControlRow_Rec") = value
        End Set
    End Property
    	Public Property DataSource() As JobApplicationSystem.Business.EmploymentHistoryRecord
        Get
            Return CType(Me._DataSource,JobApplicationSystem.Business.EmploymentHistoryRecord)
        End Get
        Set(ByVal value As JobApplicationSystem.Business.EmploymentHistoryRecord)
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
	
#Region "Section 3: You may modify the following section."
	 
	Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
	 
	End Sub
	
	Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
	 
		AddHandler Me.ViewRowButton.Click, AddressOf ViewRowButton_Click
		
	End Sub
	
	''' <summary>
	''' A non-blank key loads the stored record; a Nothing or whitespace-only key yields a fresh
	''' unsaved record, so DataSource is never Nothing after this call.
	''' </summary>
	Public Overridable Sub LoadData()
		
		If Me.RecordUniqueId IsNot nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
			Me.DataSource = JobApplicationSystem.Business.BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
		Else
			' Set DataSource as a new record
			Me.DataSource = New JobApplicationSystem.Business.EmploymentHistoryRecord()
		End If
		
	End Sub 'LoadData	
	
	' Populate the UI controls using the DataSource. 
	Public Overrides Sub DataBind()
	
		MyBase.DataBind()

		ClearControlsFromSession()

		' Make sure that the DataSource is initialized.
		If Me.DataSource Is Nothing Then
			Return
		End If

        ' Call the Set methods for each controls on the panel
        SetApplicantID()
		' Each setter writes one display control from DataSource; their order does not matter
		' because none reads another's output.
		SetEmployerLocation()
		SetEmployerName()
		SetViewRowButton()
		' Assumed new until the record reports it exists in the database; SaveViewState persists
		' this flag and Delete relies on it.
		Me.IsNewRecord = True

		If  Me.DataSource.IsCreated 
			Me.IsNewRecord = False
			
			If Me.DataSource.GetID IsNot Nothing Then
				' Serialized with ToXmlString so that Delete can rebuild the same key with
				' KeyValue.XmlToKey on a later postback.
				RecordUniqueId = Me.DataSource.GetID.ToXmlString()
			End If

		End If
		Dim isDeleted As Boolean = False

	End Sub 
	
	
    'have to set relationship for FKs, so the FK can fillup the Display As or not
    Public Overridable Sub SetApplicantID()
        
		' When the record has no ApplicantID value, the column's default value is formatted
		' instead, so the cell still shows something sensible for a new record.
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicantIDSpecified Then
		
			dim isFK as boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
			Dim keyText As String = "" 
			
			' The display-as text is used only for an expandable single-column foreign key with
			' display-as enabled; if GetDFKA returns Nothing the record's own formatted value is
			' used, otherwise the raw value's ToString.
			if isFK andAlso BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs then
                keyText = JobApplicationSystem.Business.BaseEmploymentHistoryTable.GetDFKA(Me.DataSource.ApplicantID.ToString(), BaseEmploymentHistoryTable.ApplicantID, Nothing) 
				if keyText is nothing then
					keyText = Me.DataSource.Format(BaseEmploymentHistoryTable.ApplicantID)
				end if
			else
				keyText = Me.DataSource.ApplicantID.ToString()
			end if
			
			' Encoding happens before the break insertion, so the <wbr/> tags added next are the
			' only markup in the final text.
			keyText = HttpUtility.HtmlEncode(keyText)
			
			If Not IsNothing(keyText) Then
				' After HtmlEncode the text holds no raw angle brackets, so this test passes and
				' the regex runs.
				If keyText.IndexOf("<") < 0 OrElse keyText.IndexOf(">") < 0 Then
					' Appends <wbr/> after each match so long unbroken text can wrap on narrow
					' mobile screens; for example "ABCDEFGHIJKLMNO" becomes
					' "ABCDEFGHIJK<wbr/>LMNO", and a run of entities such as "&amp;&amp;" counts
					' as one match followed by one break.
					keyText = System.Text.RegularExpressions.Regex.Replace(keyText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
				End If
			End If
			Me.ApplicantID.Text = keyText
		Else
			Me.ApplicantID.Text = BaseEmploymentHistoryTable.ApplicantID.Format(BaseEmploymentHistoryTable.ApplicantID.DefaultValue)
		End If
		
		' Blank output is replaced with a non-breaking space so the cell is never rendered empty.
		If Me.ApplicantID.Text Is Nothing OrElse Me.ApplicantID.Text.Trim() = "" Then
			Me.ApplicantID.Text = "&nbsp;"
		End If
		 

    End Sub 

    Public Overridable Sub SetEmployerLocation()
        
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
		
			' Uses the record's own Format for the column, so any column formatting rules apply
			' before encoding and wrapping.
			dim keyText As String = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerLocation)
			 
			keyText = HttpUtility.HtmlEncode(keyText)
			
			If Not IsNothing(keyText) Then
				If keyText.IndexOf("<") < 0 OrElse keyText.IndexOf(">") < 0 Then
					keyText = System.Text.RegularExpressions.Regex.Replace(keyText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
				End If
			End If
			Me.EmployerLocation.Text = keyText
		Else
			Me.EmployerLocation.Text = BaseEmploymentHistoryTable.EmployerLocation.Format(BaseEmploymentHistoryTable.EmployerLocation.DefaultValue)
		End If
		
		If Me.EmployerLocation.Text Is Nothing OrElse Me.EmployerLocation.Text.Trim() = "" Then
			Me.EmployerLocation.Text = "&nbsp;"
		End If
		 

    End Sub 

    Public Overridable Sub SetEmployerName()
        
		If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
		
			' Same steps as SetEmployerLocation; the target here is a Label rather than a Literal,
			' but both receive the already encoded text.
			dim keyText As String = Me.DataSource.Format(BaseEmploymentHistoryTable.EmployerName)
			 
			keyText = HttpUtility.HtmlEncode(keyText)
			
			If Not IsNothing(keyText) Then
				If keyText.IndexOf("<") < 0 OrElse keyText.IndexOf(">") < 0 Then
					keyText = System.Text.RegularExpressions.Regex.Replace(keyText, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
				End If
			End If
			Me.EmployerName.Text = keyText
		Else
			Me.EmployerName.Text = BaseEmploymentHistoryTable.EmployerName.Format(BaseEmploymentHistoryTable.EmployerName.DefaultValue)
		End If
		
		If Me.EmployerName.Text Is Nothing OrElse Me.EmployerName.Text.Trim() = "" Then
			Me.EmployerName.Text = "&nbsp;"
		End If
		 

    End Sub  
		''' <summary>
		''' Reuses the caller's evaluator when one is given, but always clears its variables first
		''' so values from an earlier call cannot leak in.
		''' </summary>
		Public Overridable Function EvaluateFormula(formula As String, dataSourceForEvaluate As BaseClasses.Data.BaseRecord, format As String, variables As IDictionary(Of String, Object), includeDS As Boolean, e As FormulaEvaluator) As String

			If e Is Nothing Then
				e = New FormulaEvaluator()
			End If
			e.Variables.Clear()
			
            If (Not variables Is Nothing) Then
				Dim varEnum As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
				While varEnum.MoveNext()				
					e.Variables.Add(varEnum.Current.Key, varEnum.Current.Value)
				End While
			End If
			
			If (dataSourceForEvaluate Is Nothing) Then
				' With no record given, the formula is evaluated against this row's DataSource.
				e.DataSource = DataSource
			Else
				e.DataSource = dataSourceForEvaluate
			End If
			e.CallingControl = Me

			Dim result As Object = e.Evaluate(formula)

			If result Is Nothing Then
				Return ""
			End If

			' A format string is applied only when the formula does not already call Format(
			' itself; for example formula "Salary" with format "C" is formatted here, but
			' "Format(Salary, 'C')" is returned as evaluated.
			If Not (String.IsNullOrEmpty(format)) Then
				If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
					Return BaseFormulaUtils.Format(result, format)
				End If
			End If

			Return result.ToString()

		End Function
		
		''' <summary>
		''' The shorter overloads fill the missing arguments with Nothing, and includeDS defaults to
		''' True, before delegating to the full version.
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

		Public Overridable Function EvaluateFormula(formula As String, includeDS As Boolean) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)	
		End Function

		Public Overridable Function EvaluateFormula(formula As String) As String
			Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
		End Function

								

	Public Overridable Sub RegisterPostback()

		
	End Sub

	''' <summary>
	''' This is the Main Save function. All SubSave called from here.
	''' </summary>
	Public Overridable Sub SaveData()
		
		' Populate the Data Source object with the fields
		' (if the DataSource is NULL, this will create a new record 
		' and populate its fields).
		Me.LoadData()
		
		' Sequence matters: LoadData supplies the record to fill, Validate runs before any UI
		' value is copied, and the save happens only afterwards.
		Me.Validate()
        ' Populate all UI data in DataSource object.
        Me.GetUIData()

		' Save the DataSource if it has changed.
		If Me.DataSource.IsAnyValueChanged = True Then
			' Saving happens only when some field changed, and only then is the parent table told
			' to reload.
			Me.DataSource.Save()
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
			CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
		End If
		

		' Set IsDirty so the record will be reloaded from database on the next postback.
		Me.DataChanged = True
		' These flags make PreRender reload and rebind this row from the database on the same
		' request.
		Me.ResetData = True

      

	End Sub 'SaveData
	
	''' <summary>
	''' Save Employment History data in UI to EmploymentHistory Object.
	''' </summary>
	Public Overridable Sub GetUIData() 
		' Copies UI values into DataSource one field at a time through overridable per-field
		' methods.
		Me.GetApplicantID()
		Me.GetEmployerLocation()
		Me.GetEmployerName()
		
		
	End Sub 'GetUIData	
	Public Overridable Sub GetApplicantID()
			
	End Sub 'GetApplicantID
	Public Overridable Sub GetEmployerLocation()
			
	End Sub 'GetEmployerLocation
	Public Overridable Sub GetEmployerName()
			
	End Sub 'GetEmployerName
		
	''' <summary>
	''' Create a where clause for the primary key of this record.
	''' </summary>
		
	Public Overridable Function CreateWhereClause() As WhereClause
        Dim qualified As Boolean = False
	
        Return Nothing
	End Function

	
	''' <summary>
	''' Called by SaveData before GetUIData; an exception raised here stops the save.
	''' </summary>
	Public Overridable Sub Validate()
    End Sub
		
	''' <summary>
	''' Deletes the record from the database.
	''' </summary>
	Public Overridable Sub Delete()
	
		' Only continue if this is an existing record.
		If Me.IsNewRecord Then
			' A row that was never saved has no database key to delete.
			Return
		End If
		
		' Get the primary key of this record, so we can delete the record.
		Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
		
		' Delete the record.
		JobApplicationSystem.Business.BaseEmploymentHistoryTable.DeleteRecord(pk)
		
        'update the ResetDataFlag in the parent DataGrid control
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
        ' Both flags are set on the parent table so it reloads its rows and no longer shows the
        ' deleted record.
        CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
		
	End Sub


	
   
   ''' <summary>
   ''' Runs the reload inside a transaction so LoadData and DataBind share one connection, which the
   ''' Finally block always closes.
   ''' </summary>
   Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' Open connection.
            DbUtils.StartTransaction

            RegisterPostback()

			' If this is a postback from a related control, refresh the data.
			If not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
					
				' Skipped when the page already has an error, so the user's view is not
				' overwritten by a reload.
				LoadData()
				DataBind()

				
			End If
	
			
			
		Catch ex As Exception
			' Any failure is shown to the user as a script alert instead of breaking the page
			' render.
			Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			' Close connection.
			DbUtils.EndTransaction
		End Try
		
    End Sub  
     
	Protected Overrides Sub SaveControlsToSession()
		MyBase.SaveControlsToSession()	

	End Sub
	
	Protected Overrides Sub ClearControlsFromSession()
		MyBase.ClearControlsFromSession()	

	End Sub
	
	' Load ViewState data for the control
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		
        MyBase.LoadViewState(savedState)
        
        ' IsNewRecord is round-tripped as the text "True" or "False" and parsed back with
        ' Boolean.Parse; a missing or blank entry leaves the current value.
        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
            
		If isNewRecordText IsNot nothing  AndAlso isNewRecordText.Trim <> "" Then
			Me.IsNewRecord = Boolean.Parse(isNewRecordText)
		End If 
        
        Dim checkSumText As String = CType(ViewState("CheckSum"), String)
            
		If checkSumText IsNot nothing  AndAlso checkSumText.Trim <> "" Then
			Me.CheckSum = checkSumText
		End If 
		
        
	End Sub 'LoadViewState

	' Save ViewState data for the control
    Protected Overrides Function SaveViewState() As Object
    
		' Written into ViewState before the base call so these entries are included in the state
		' it returns.
		ViewState("IsNewRecord") = Me.IsNewRecord.ToString()

		ViewState("CheckSum") = Me.CheckSum

		Return MyBase.SaveViewState()
    	        
	End Function 'SaveViewState

	#Region "Handle View Row 'Handles ViewRowButton.Click'"

		Public Overridable Sub SetViewRowButton()
    End Sub

	' event handler for ImageButton
	Public Overridable Sub ViewRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
	
			
		Dim shouldRedirect As Boolean = True
		' {PK} is a placeholder that ModifyRedirectUrl later replaces with this row's record key.
		Dim url As String = "../EmploymentHistory/Show-EmploymentHistory-Mobile.aspx?EmploymentHistory={PK}"
		
		
		
        	   
        ' Passes the current page's RedirectStyle on to the detail page when one was given.
        If Me.Page.Request("RedirectStyle") <> ""	Then
            url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        
        Dim confirmMsg As String = ""
  
        ' Open connection.
        Try
            DbUtils.StartTransaction
           
               ' The row resolves its own record placeholders first, and the page then handles
               ' whatever expressions remain.
               url = Me.ModifyRedirectUrl(url, "", True)
     
              url = Me.Page.ModifyRedirectUrl(url, "", True)
                	
        Catch ex As Exception
			Me.Page.RollBackTransaction(sender)
			
			' A failed URL build cancels the redirect and marks the page in error, which also
			' stops PreRender from reloading data.
			shouldRedirect = False
			Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)			
		Finally
			' Close connection.
			DbUtils.EndTransaction
		End Try
        
        If shouldRedirect Then
            ' Asks the page to save control state to session before leaving, so it can be restored
            ' when the user returns.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
        End If     
	End Sub
	
#End Region

  
#End Region

#Region "Section 4: Do not modify this section."

		#Region "Public Properties"


		Public ReadOnly Property ApplicantID() As System.Web.UI.WebControls.Literal
		Get
				' Looked up by ID on every access rather than cached, so each call walks the
				' control tree again.
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), System.Web.UI.WebControls.Literal)
		End Get
		End Property
		Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.Literal
		Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.Literal)
		End Get
		End Property

		Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.Label
		Get
			Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.Label)
		End Get
		End Property

		Public ReadOnly Property SelectRow() As System.Web.UI.WebControls.CheckBox
		Get
		Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow"), System.Web.UI.WebControls.CheckBox)
		End Get
		End Property
		
		Public ReadOnly Property ViewRowButton() As System.Web.UI.WebControls.ImageButton
			Get
				Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton"), System.Web.UI.WebControls.ImageButton)
			End Get
		End Property

		#End Region
	
		#Region "Helper Properties"
	
		''' <summary>
		''' Shadows the base Page to give typed access to the application page members used here,
		''' such as ErrorOnPage and ModifyRedirectUrl.
		''' </summary>
		Public Shadows ReadOnly Property Page() As BaseApplicationPage
			Get
				Return CType(MyBase.Page,BaseApplicationPage)
			End Get
		End Property
	
		#End Region



         Public Overrides  Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String

             ' Resolves placeholders through the page's EvaluateExpressions, passing this row as
             ' the context.
             Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
         End Function
        
        Public Overrides  Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String

             Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
         End Function
         
        Public Overrides  Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String

            Dim rec As EmploymentHistoryRecord = Nothing
            
            Try
                ' A failure to fetch the record is swallowed here; it matters only when the URL
                ' actually needs record values.
                rec = Me.GetRecord
            Catch
            End Try
            
         ' Throws only if the URL has a { placeholder and no record was found; a URL such as
         ' "../Home.aspx" passes even with no record.
         If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
              ' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
         End If

         Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        
        
        Public Overrides  Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String

            Dim rec As EmploymentHistoryRecord = Nothing
            
            Try
               rec = Me.GetRecord
            Catch
            End Try
            
         If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
              ' Localization.
              
			Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
         End If

          ' includeSession chooses between the four-argument overload and the five-argument one
          ' called with False.
          If includeSession Then
          		 Return EvaluateExpressions(url, arg, rec, bEncrypt)
            	Else
             Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        
         Public Overridable Function GetRecord() As  EmploymentHistoryRecord
            ' Prefers the record already loaded for this request, avoiding a database read.
            If me.DataSource IsNot Nothing
				Return me.DataSource	
            End If
            
            If Me.RecordUniqueId IsNot Nothing Then
				' Falls back to loading by the ViewState key; with neither a DataSource nor a key,
				' a localized error is raised.
				Return JobApplicationSystem.Business.BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If

            ' Localization.
			Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function
		
End Class

#End Region

  
End Namespace
