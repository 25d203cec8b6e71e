#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Web
Imports BaseClasses
Imports BaseClasses.Data
Imports System.Web.UI.WebControls

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Imports System.Web.UI
Imports BaseClasses.Utils
#End Region

Namespace Controls.Edit_UserRole


''' <summary>
''' The BaseUserRoleRecordControl implements the user interface for the UserRole table.
''' </summary>
Public class BaseUserRoleRecordControl
        Inherits BaseApplicationRecordControl

    ''' <summary>
    ''' Lets data-source formulas call back into this control's EvaluateFormula, so overrides in a
    ''' subclass take effect.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region "Event Handlers"

	Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

	End Sub

	''' <summary>
	''' Event handlers are not kept between requests, so they are attached again on every load.
	''' </summary>
	Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
        ' Setup the event handlers.

		AddHandler RoleID.SelectedIndexChanged, AddressOf RoleID_SelectedIndexChanged
		AddHandler UserId0.SelectedIndexChanged, AddressOf UserId0_SelectedIndexChanged
    End Sub

#End Region

#Region "State Management"

    Private _PreviousUIData As Hashtable = New Hashtable
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        Set(ByVal value As Hashtable)
            Me._PreviousUIData = value
        End Set
    End Property

    Dim _checkSum As String

    Public Overridable Property CheckSum() As String
        Get
            Return Me._checkSum
        End Get
        Set(ByVal value As String)
            Me._checkSum = value
        End Set
    End Property

    ''' <summary>
    ''' Held in view state, so the key set by DataBind is still there on the next postback for
    ''' LoadData and Delete.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CStr(ViewState("BaseUserRoleRecordControl_Rec"))
        End Get
        Set(ByVal value As String)
            ViewState("BaseUserRoleRecordControl_Rec") = value
        End Set
    End Property
    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()
    End Sub

#End Region

#Region "Public Properties"
    <Browsable(False)> _
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' The cast fails when the control sits on a page that is not a BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

	Public Property DataSource() As UserRoleRecord
		Get
            Return CType(Me._DataSource,UserRoleRecord)
        End Get
        Set(ByVal value As UserRoleRecord)
            Me._DataSource = value
        End Set
	End Property
	
    
#End Region  
  
#Region "Shadow Properties"

      ''' <summary>
      ''' Looked up by control ID on each access. The result is Nothing if the page has no control
      ''' with that ID.
      ''' </summary>
      Public ReadOnly Property RoleID() As BaseClasses.Web.UI.WebControls.QuickSelector
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleID"), BaseClasses.Web.UI.WebControls.QuickSelector)
          End Get
      End Property
      
        
      Public ReadOnly Property RoleIDLabel() As System.Web.UI.WebControls.Literal
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "RoleIDLabel"), System.Web.UI.WebControls.Literal)
          End Get
      End Property
      
      Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
          End Get
      End Property
      
        
      Public ReadOnly Property UserId0() As BaseClasses.Web.UI.WebControls.QuickSelector
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserId0"), BaseClasses.Web.UI.WebControls.QuickSelector)
          End Get
      End Property
      
        
      Public ReadOnly Property UserIDLabel() As System.Web.UI.WebControls.Literal
          Get
              Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "UserIDLabel"), System.Web.UI.WebControls.Literal)
          End Get
      End Property
      
      
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function
    
    Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
        Dim rec As UserRoleRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        ' A failed record lookup is swallowed on purpose. A URL with no {...} placeholders can
        ' still be evaluated without a record. Only a URL that needs field values makes this
        ' throw.
        If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
    
    Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
        Dim rec As UserRoleRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch
        End Try
        If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
        
        ' Passing False as the extra argument evaluates the URL without session values.
        If includeSession Then
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        Else
            Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

  
#End Region

#Region "Public Methods"


    ''' <summary>
    ''' Prefers the record already held in memory. Otherwise it reloads the record by the key kept
    ''' in view state. With neither, it throws, so callers that can work without a record must
    ''' catch.
    ''' </summary>
    Public Overridable Function GetRecord() As UserRoleRecord
        If Not Me.DataSource Is Nothing Then
            Return Me.DataSource
        End If
        
        If Me.RecordUniqueId IsNot Nothing Then
            Return UserRoleTable.GetRecord(Me.RecordUniqueId, True)
        End If
        
        Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        
    End Function


    ' Load data from the database into the DataSource object.
    Public overridable  Sub LoadData()
        ' The LoadData method is called when the DataSource is not already loaded.
        ' It's main purpose is to load the DataSource from the database.
        ' By Default, this means querying the table based on the record id. 
        
        ' The RecordUniqueId is the key to an internal cache of UserRoleRecord objects.  
        ' The Primary Key(s) for the UserRole object are:-
        ' UserId0
        
        ' The UniqueId is normally the string version of the Primary Key.
        ' The record must be reloadable with subsequent calls to LoadData with the same key.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
            ' Load by Primary Key.
            Me.DataSource = UserRoleTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        
        ' No RecordUniqueId is specified so we load based on the Query String value.
        
        ' Create a where clause based on the query string value
         Dim wc As WhereClause = CreateWhereClause()
         Dim pnl As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
         If Not pnl Is Nothing Then
             pnl.Visible = True
         End If
        
         ' No query to run means there is no record to show. A blank record is used and the panel
         ' is hidden. SaveData checks the hidden panel and skips saving.
         If wc Is Nothing OrElse wc.RunQuery = False Then
             Me.DataSource = New UserRoleRecord()
             If pnl IsNot Nothing then
                 pnl.Visible = False
             
             End If
             Return
        
         Else
             ' Get the DataSource based on the where clause in wc.
             Dim recList() As UserRoleRecord = UserRoleTable.GetRecords(wc, Nothing, _
                                                                                            0, 2 )
        
            ' Initialize RecordUniqueId with the UniqueId for this DataSource, 
            ' it will be used in subsequent post-backs to reload the DataSource.
            If recList.Length = 0 Then
                '   Set the filter.RunQuery to False if no record is found so
                '   that users can modify the query through UI and not get an error message. 
                wc.RunQuery = False
                If Not pnl Is Nothing Then
                    pnl.Visible = False
                End If
                Return  
            
            
            Else
                ' The row is fetched again by its key, the same path later postbacks use. This
                ' keeps the first load and the reloads consistent.
                Me.DataSource = UserRoleTable.GetRecord(recList(0).GetID().ToXmlString(), True)
            End If
        End If

    
    End Sub

	
    Public Overrides Sub DataBind()
        ' The DataBind method initializes the controls with the values from the DataSource.
        
        ' The first step of DataBind is to call the base class.
        MyBase.DataBind()
		
		' Clear all the control values saved in the session.
        Me.ClearControlsFromSession()
		
        If Me.DataSource Is Nothing Then
            Return
        End If
        
        ' Initialize each control and its label with the value in the data source.
		
        Me.SetRoleID()
        Me.SetRoleIDLabel()        
        
        Me.SetUserId0()
        Me.SetUserIDLabel()        

        ' Set IsNewRecord to false if a record has been loaded.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False

            ' Record the unique id of each record.  This is used during a postback to
            ' reload the same record.  This RecordUniqueId of the Control is used
            ' in the LoadData method to reload the record.
            If (Me.DataSource.GetID() IsNot Nothing) Then
                ' Only an existing record gets a key. New records keep whatever RecordUniqueId was
                ' there before.
                Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
            End If
            
	
        End If

        Dim bShouldSetHistoryUrls As Boolean = False
    End Sub

    ' Initializes the RoleID control to reflect the values in the corresponding field of the
	 ' Data Source object.
	Public Overridable Sub SetRoleID()
	
        Dim evaluator As FormulaEvaluator
	
        Dim formula As String
        formula = Nothing
        ' The value comes from the record when set. An existing record with no role gets no value
        ' rather than the column default. Only a record that does not exist yet falls back to the
        ' default.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.RoleIDSpecified Then
	        formula = Me.DataSource.RoleID.ToString()
         ElseIf (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated   Then
	        formula = Nothing
	    Else
            formula =  UserRoleTable.RoleID.DefaultValue
		End If

        ' An empty value selects the "Please Select" entry, whose value is --PLEASE_SELECT--. The
        ' popup link below sends the same marker as EmptyValue, so the two must stay equal.
        If formula Is Nothing OrElse formula = "" Then
            ' Reset the display text.
            MiscUtils.ResetSelectedItem(Me.RoleID, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        End If

        Me.RoleID.SetFieldMaxLength(50)
        
		
        Dim specifiedUIData As IDictionary(Of String, Object)
        specifiedUIData = New Dictionary(Of String, Object)
        
        
		
        evaluator = New FormulaEvaluator(Nothing)
		
        
        ' If the formula is a value, attempt to set the value.
        If Not formula Is Nothing AndAlso formula.Trim() <> "" Then
            ' The value is first matched against the list items as a value, then as display text.
            ' Only if both fail is the Role table queried.
            If Not MiscUtils.SetSelectedValue(Me.RoleID, formula) Then
                If Not MiscUtils.SetSelectedDisplayText(Me.RoleID, formula) Then
			
                    Dim filter2 As CompoundFilter
                    filter2 = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
		
                    Dim clause2 As New WhereClause
		
                    Dim filter1 As New ColumnValueFilter(RoleTable.RoleID, formula, BaseFilter.ComparisonOperator.EqualsTo, False)
			
                    filter2.AddFilter(filter1)
                    clause2.AddFilter(filter2, CompoundFilter.CompoundingOperators.And_Operator)
			
                    Try
                        ' Any error in this lookup is swallowed, so a role that cannot be found
                        ' leaves the selector as it was.
                        Dim recs() As RoleRecord = RoleTable.GetRecords(clause2, New OrderBy(False, False), 0, 1)
					
                        Dim UIData As IDictionary(Of String, Object)
                        UIData = New Dictionary(Of String, Object)

                        Dim value As String
                        Dim displayText As String
                        If recs IsNot Nothing AndAlso recs.Length = 1 Then
                            Dim rec As RoleRecord = recs(0)
                            value = Nothing
                            displayText = Nothing
                            If rec.RoleIDSpecified Then
                                value = rec.RoleID.ToString()
                                ' The display text is chosen in order. First comes the
                                ' ApplyDisplayAs text, and only for a fully qualified foreign key.
                                ' Then comes the formatted RoleName. Last comes the raw ID, so the
                                ' item is never blank.
                                Dim fullyQualified As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.RoleID)
                                If fullyQualified AndAlso UserRoleTable.RoleID.IsApplyDisplayAs Then
                                    ' ApplyDisplayAs stored procedure is present 
                                    displayText = UserRoleTable.GetDFKA(rec, UserRoleTable.RoleID)
                                End If
                                If Not fullyQualified  Or String.IsNullOrEmpty(displayText) Then
                                    displayText = rec.Format(RoleTable.RoleName)

                                End If
                                If displayText Is Nothing OrElse displayText.Trim() = "" Then
                                    displayText = value
                                End If
                                MiscUtils.ResetSelectedItem(Me.RoleID, New ListItem(displayText, Value))
                            End If

                        End If
                    Catch
                    End Try
                End If
            End If
        End If
                
  
        
        '  Attache a QuickSelector Popup window with the control.
        Dim quickSelectorLink As String
        quickSelectorLink = ModifyRedirectUrl("../Role/Role-QuickSelector.aspx", "", True)
        quickSelectorLink = Page.ModifyRedirectUrl(quickSelectorLink,"", True )
        ' Every popup parameter except Target is encrypted. Target is the client ID of this
        ' selector, which the popup writes its choice back into.
        quickSelectorLink = quickSelectorLink & "?Target="  & Me.RoleID.ClientID  &  "&DFKA=" & Page.Encrypt("RoleName", True) & "&IndexField=" & Page.Encrypt("RoleID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        ' The returned false stops the browser's own click handling. AutoPostBack is lower-cased
        ' so the script gets true or false.
        Me.RoleID.Attributes("onClick") = "initializePopupPage(this, '" & quickSelectorLink & "', " & Convert.ToString(Me.RoleID.AutoPostBack).ToLower() & ", event); return false;"

	End Sub
	
	 ' Initializes the UserId0 control to reflect the values in the corresponding field of the
	 ' Data Source object.
	Public Overridable Sub SetUserId0()
	
        Dim evaluator As FormulaEvaluator
	
        Dim formula As String
        formula = Nothing
        ' Chooses the value in the same way as SetRoleID: the record's value, nothing for an
        ' existing record without one, or the column default for a new record.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.UserId0Specified Then
	        formula = Me.DataSource.UserId0.ToString()
         ElseIf (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.IsCreated   Then
	        formula = Nothing
	    Else
            formula =  UserRoleTable.UserId0.DefaultValue
		End If

        If formula Is Nothing OrElse formula = "" Then
            ' Reset the display text.
            MiscUtils.ResetSelectedItem(Me.UserId0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        End If

        Me.UserId0.SetFieldMaxLength(50)
        
		
        Dim specifiedUIData As IDictionary(Of String, Object)
        specifiedUIData = New Dictionary(Of String, Object)
        
        
		
        evaluator = New FormulaEvaluator(Nothing)
		
        
        ' If the formula is a value, attempt to set the value.
        If Not formula Is Nothing AndAlso formula.Trim() <> "" Then
            If Not MiscUtils.SetSelectedValue(Me.UserId0, formula) Then
                If Not MiscUtils.SetSelectedDisplayText(Me.UserId0, formula) Then
			
                    Dim filter2 As CompoundFilter
                    filter2 = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
		
                    Dim clause2 As New WhereClause
		
                    Dim filter1 As New ColumnValueFilter(UserTable.UserId0, formula, BaseFilter.ComparisonOperator.EqualsTo, False)
			
                    filter2.AddFilter(filter1)
                    clause2.AddFilter(filter2, CompoundFilter.CompoundingOperators.And_Operator)
			
                    Try
                        Dim recs() As UserRecord = UserTable.GetRecords(clause2, New OrderBy(False, False), 0, 1)
					
                        Dim UIData As IDictionary(Of String, Object)
                        UIData = New Dictionary(Of String, Object)

                        Dim value As String
                        Dim displayText As String
                        If recs IsNot Nothing AndAlso recs.Length = 1 Then
                            Dim rec As UserRecord = recs(0)
                            value = Nothing
                            displayText = Nothing
                            If rec.UserId0Specified Then
                                value = rec.UserId0.ToString()
                                Dim fullyQualified As Boolean = UserRoleTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(UserRoleTable.UserId0)
                                If fullyQualified AndAlso UserRoleTable.UserId0.IsApplyDisplayAs Then
                                    ' ApplyDisplayAs stored procedure is present 
                                    displayText = UserRoleTable.GetDFKA(rec, UserRoleTable.UserId0)
                                End If
                                ' Falls back to the formatted user ID when no ApplyDisplayAs text
                                ' applies, and then to the raw value.
                                If Not fullyQualified  Or String.IsNullOrEmpty(displayText) Then
                                    displayText = rec.Format(UserTable.UserId0)

                                End If
                                If displayText Is Nothing OrElse displayText.Trim() = "" Then
                                    displayText = value
                                End If
                                MiscUtils.ResetSelectedItem(Me.UserId0, New ListItem(displayText, Value))
                            End If

                        End If
                    Catch
                    End Try
                End If
            End If
        End If
                
  
        
        '  Attache a QuickSelector Popup window with the control.
        Dim quickSelectorLink As String
        quickSelectorLink = ModifyRedirectUrl("../User/User-QuickSelector.aspx", "", True)
        quickSelectorLink = Page.ModifyRedirectUrl(quickSelectorLink,"", True )
        ' The popup shows users as "Lastname, Firstname". The doubled quotes are VB escapes inside
        ' the formula text.
        quickSelectorLink = quickSelectorLink & "?Target="  & Me.UserId0.ClientID  &  "&Formula=" & Page.Encrypt("= Lastname + "", "" + Firstname", True) & "&IndexField=" & Page.Encrypt("UserID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True)
        Me.UserId0.Attributes("onClick") = "initializePopupPage(this, '" & quickSelectorLink & "', " & Convert.ToString(Me.UserId0.AutoPostBack).ToLower() & ", event); return false;"

	End Sub
	

    ' Override of SetLabels for RoleID
	Public Overridable Sub SetRoleIDLabel()
		
    End Sub
		
    ' Override of SetLabels for UserId0
	Public Overridable Sub SetUserIDLabel()
		
    End Sub
		
            
    ' Reset the control to its unmodified state at page load.
    Public Overridable Sub ResetControl()
        
	
        

    End Sub

#Region "Formula Functions"

    'EvaluateFormula evaluates a Formula string and and returns the value.
    '@param Formula: Formula string to be evaluated.
    '@param DataSource: the primary data of the control.
    '@param Format: the format string to be applied to the output.
    '@param Variables: a dictionary of variable names and their values for use in the formula.
    '@param e: FormulaEvaluator object to evaluate the formula.
    '@returns String value of the formula.
    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean, _
                                                ByVal e As FormulaEvaluator) As String
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' The evaluator's variables are cleared first, so a passed-in evaluator loses any
        ' variables it held before this call.
        e.Variables.Clear()
        If variables IsNot Nothing Then
            Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object))
            enumerator = variables.GetEnumerator()
            While enumerator.MoveNext()
                e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
            End While
        End If

        ' With no record given, the formula is evaluated against this control's DataSource.
        If (dataSourceForEvaluate Is Nothing) Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim value As Object
        value = e.Evaluate(formula)
        ' A null result is returned as an empty string, never Nothing.
        If value Is Nothing Then
            Return ""
        End If

        If (Not String.IsNullOrEmpty(format)) Then
            ' The format is skipped when the formula calls Format( itself, so the value is not
            ' formatted twice.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(value, format)
            End If
        End If
        Return value.ToString()
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord, _
                                                ByVal format As String, _
                                                ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord, _
                                                ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord, _
                                                ByVal variables As IDictionary(Of String, Object), _
                                                ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal dataSourceForEvaluate As BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, _
                                                ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


#End Region

    'Register the javascript functions and objects used for postback.
    Public Overridable Sub RegisterPostback()
        
    End Sub

    'Loads the data from the database and posts the change to the database.
    Public Overridable Sub SaveData()
        
        ' Does the Save action cause the Data to Load from the database.
        Me.LoadData()
    
        Dim pnl As System.Web.UI.WebControls.Panel = CType(MiscUtils.FindControlRecursively(Me, "UserRoleRecordControlPanel"), System.Web.UI.WebControls.Panel)
        If Not IsNothing(pnl) Then
            ' A hidden panel means LoadData found no record to edit, so nothing is saved.
            If pnl.Visible = False  Then
                Return                
            End If
        End If

        If IsNothing(Me.DataSource) Then
            ' A record must be selected before Save button is enabled.
            Return
        End If

        ' Validate runs before the UI values are read. It can throw to stop the save before the
        ' record is touched.
        Me.Validate()
        Me.GetUIData()
        ' Save only if any field of the current record has changed.
        If (Me.DataSource.IsAnyValueChanged) Then
            Me.DataSource.Save()
        End If

        ' These flags make PreRender reload and rebind, so the page shows the saved state.
        Me.DataChanged = True
        Me.ResetData = True

    End Sub

    ' Get the data from the UI and put it in the DataSource
    Public Overridable Sub GetUIData()
    
        Me.GetRoleID()
        Me.GetUserId0()
    
    End Sub



    Public Overridable Sub GetRoleID()
            
        ' Parses the posted selection into RoleID. The --PLEASE_SELECT-- marker goes through the
        ' same Parse call as any other value.
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.RoleID), UserRoleTable.RoleID)
        
    End Sub
    Public Overridable Sub GetUserId0()
            
        Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.UserId0), UserRoleTable.UserId0)
        
    End Sub

    
    'Creates a filter based on the Current Page inputs. 
    Public Overridable Function CreateWhereClause() As WhereClause
    
        Dim BindExistingRecord As Boolean = False

        ' Clears any filter left on the shared table instance so it does not narrow this lookup.
        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()


        ' Compose the WHERE clause from the record key passed in the query string.


        Dim searchString As String
        ' The record key arrives encrypted in the UserRole query parameter. A missing or blank
        ' value stops the page with an error naming that parameter.
        searchString = Page.Decrypt(Page.Request.QueryString("UserRole"))
        If searchString Is Nothing OrElse searchString.Trim() = "" Then
            Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "UserRole"))
        End If

        ' The decrypted key is kept in session under a name tied to this page.
        HttpContext.Current.Session("QueryString in Edit-UserRole") = searchString

        ' The query string holds either an XML key or the plain key value.
        If KeyValue.IsXmlKey(searchString) Then
            Dim _keys As KeyValue = KeyValue.XmlToKey(searchString)
            wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, _keys.GetColumnValueString(UserRoleTable.UserId0))
        Else
            wc.iAND(UserRoleTable.UserId0, BaseFilter.ComparisonOperator.EqualsTo, searchString)
        End If


        Return wc
    End Function

    ''' <summary>
    ''' Always returns an empty where clause. The arguments and the session value read here do not
    ''' change the result.
    ''' </summary>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators as String) As WhereClause

        UserRoleTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()
        Dim appRelativeVirtualPath As String
        Dim UseOr As Boolean = False
        appRelativeVirtualPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String) 
    

        Return wc
    End Function


	Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText as String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList) As Boolean
	   
	    Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function
    
    ''' <summary>
    ''' Builds the shortened text shown for one type-ahead result and adds it to resultList.
    ''' prefixText is the typed text, and columnLength is the widest text to show. The AutoTypeAhead
    ''' values pick how matches are found and where the window is placed.
    ''' </summary>
    Public Overridable Function FormatSuggestions(prefixText As String, resultItem As String, columnLength As Integer, AutoTypeAheadDisplayFoundText as String, autoTypeAheadSearch As String, AutoTypeAheadWordSeparators As String, resultList As ArrayList, stripHTML As Boolean) As Boolean
    	 	
        ' HTML is stripped from both strings first, so the match and the window positions refer to
        ' the plain text.
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
	    End If
		 
		Dim index As Integer 
		' The match position is found by upper-casing both strings in the current thread culture,
		' so the search ignores case. A result of -1 means no match, and 0 means the item starts
		' with the prefix.
		index = ResultItem.ToUpper(Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(Threading.Thread.CurrentThread.CurrentCulture))
		 
		Dim newValue As String
	    newValue = ""
		Dim bFound as Boolean
		bFound = False
     	Dim addedToList As Boolean
	    addedToList = False
		   
		If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0 Then
		    Dim regexObj As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If regexObj.IsMatch(ResultItem) Then
                index = regexObj.Match(ResultItem).Index
                bFound = True
            End If
		    If index >= 0 AndAlso Not ResultItem.Chars(index).ToString() = " " Then
                Dim regObj1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                If regObj1.IsMatch(ResultItem) Then
                   index = regObj1.Match(ResultItem).Index
                   bFound = True
                End If
            End If
	    End If       
	    
		' An item that does not start with the prefix is used only if a word-start match was found
		' or the mode allows matches anywhere. Otherwise nothing is added and False is returned.
		If index = 0 Or bFound Or Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
		    If Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
			   Dim anywhereRegex As Regex = New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
			   If Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso anywhereRegex.IsMatch(ResultItem) Then
					  index = anywhereRegex.Match(ResultItem).Index
					  bFound = True
	           End If
			 ' If the rest of the item from the match fits in one column width, it is shown
			 ' unshortened. Otherwise a window of columnLength characters starting at the match is
			 ' trimmed forward to whole words.
			 If Len(ResultItem) - index <= columnLength Then
				if index =0 then 
				   newValue = ResultItem
				else   
			      newValue = ResultItem.Substring(index) 
			    End if
		     Else
			     newValue = StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, StringUtils.Direction.Forward)
    	     End If            
		     ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
			    Dim requiredIndex As Integer
			    ' CType on a Double rounds half to even. A columnLength of 10 gives 5, 7 gives 4
			    ' (3.5 rounds up), and 5 gives 2 (2.5 rounds down).
			    requiredIndex = CType(columnLength / 2, Integer)
			    If Len(ResultItem) <= columnLength Then
					 newValue = ResultItem
		            ElseIf index + Len(prefixText) >= Len(resultItem) - 1 OrElse  Len(resultItem) - index < requiredIndex Then
		                newValue  = StringUtils.GetSubstringWithWholeWords(resultItem,Len(ResultItem) - 1 - columnLength, Len(ResultItem) - 1, StringUtils.Direction.Backward)
		            ElseIf index <= requiredIndex Then
			             newValue = StringUtils.GetSubstringWithWholeWords(resultItem,0, columnLength, StringUtils.Direction.Forward)
		            Else
                         ' The window is centred on the match: it starts half a column before the
                         ' match and spans one column width.
                         newValue  = StringUtils.GetSubstringWithWholeWords(resultItem,index - requiredIndex , index - requiredIndex + columnLength, StringUtils.Direction.Both)
            End If
		    ElseIf Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
					    Dim validChars As Regex = New Regex("\s", RegexOptions.IgnoreCase) 
			            ' The window is cut at the first whitespace after the end of the match. If none
			            ' follows, it runs to the end of the item.
			            Dim endOfMatch As Integer = ResultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
			            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
			            If validChars.IsMatch(ResultItem, endOfMatch) Then
							 index = validChars.Match(ResultItem, endOfMatch).Index
						Else
						    index =  resultitem.Length
			            End If
						If index > Len(ResultItem) Then
							index = Len(resultItem)
						End If
		                ' If the match ends within the first column width, the item is shown from
		                ' its start. Otherwise a window of columnLength characters ending at the
		                ' match is taken, trimmed backward to whole words.
		                If index <= columnLength Then
				           newValue = ResultItem.Substring(0, index)
		                Else
							newValue  = StringUtils.GetSubstringWithWholeWords(resultItem, Index - columnLength, index, StringUtils.Direction.Backward)
			            End If
		    End If
				
				Dim newIndex As Integer
				newIndex = newvalue.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
				
				' Trimming to whole words can cut the prefix out of the window. Such an item is
				' rejected rather than shown without the text the user typed.
				If newIndex < 0 Then
				    Return False
                End If
				
                Dim regexObj As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase)
				Dim indexNewLine As Integer
				indexNewLine = -1
				' Only the line holding the match is kept. The text is cut at the first line break
				' after the match, then before the last line break ahead of it.
				If regexObj.IsMatch(newValue, newIndex) Then 
					indexNewLine = regexObj.Match(newValue, newIndex).Index
                End If
				If indexNewLine > -1 Then
					newValue = newValue.Substring(0, indexNewLine)
                End If
				
				Dim regObj1 As Regex = New Regex("(\r\n|\n)", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
				Dim indexNewLine2 As Integer
				indexNewLine2 = -1
				If regObj1.IsMatch(newValue, newIndex) Then
		           indexNewLine2 = regObj1.Match(newValue, newIndex).Index
		        End If
				If indexNewLine2 > -1 Then
					' The cut skips the whole break, so a \r\n pair does not leave a stray \r at
					' the start.
					newValue = newValue.Substring(indexNewLine2+regObj1.Match(newValue, newIndex).Length)
                End If
				
				    If Not String.IsNullOrEmpty(newValue) Then
						' Duplicate display strings are added only once. The return value is True
						' only when this call added a new entry.
						If Not resultList.Contains(newValue) Then
							    resultList.Add(newValue)
							    addedToList = True
									    
						End If
                    End If
					
		End If
		
		Return addedToList
	End Function
  
    Public Overridable Sub Validate()
        ' The validate method is invoked before SaveData. 
        ' Any last minute custom validation can be put 
        ' here.
    End Sub
    
    Public Overridable Sub Delete()
        If IsNewRecord Then
            ' Must be a new record that has not been saved.
            Return
        End If
        
        ' Delete the current records from the database.
        Dim keys As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        UserRoleTable.DeleteRecord(keys)
    End Sub

#End Region

#Region "Helper Functions"

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' This event occurs just before the control is rendered.
        ' It it almost identical to Control_Load, however there are a few cases where 
        ' a second load is needed.  i.e. events that happen on the postback target that is not yet determined
        ' in the Control_Load.
        ' However, the DataBind must be called in either Control_Load or Control_PreRender.
        ' This event can also be used to do last minute updates before the database 
        ' data is actually presented.

        Try
            ' All loading in this handler runs in one transaction. It is ended in Finally even on
            ' the early return or an error.
            BaseClasses.Utils.DbUtils.StartTransaction
            Me.RegisterPostback()
            ' Nothing is reloaded after an error on the page, or on a refresh that changed no
            ' data. This keeps the values the user posted visible.
            If Me.Page.ErrorOnPage Or (Me.Page.IsPageRefresh And Not Me.DataChanged) Then
                Return
            End If
            
            
            ' We only need to Load the DataSource if the data has changed
            ' or must be reset by a previous event.
            
            If Me.DataChanged OrElse Me.ResetData Then
                Me.LoadData()
                DataBind()
           End If
                    
        
        Catch ex As Exception
            ' Errors are shown to the user as a script alert instead of failing the page.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
    End Sub
    
    ''' <summary>
    ''' IsNewRecord and CheckSum are kept in view state as strings so they survive postbacks. A
    ''' blank value leaves the current setting unchanged.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordText IsNot Nothing AndAlso isNewRecordText.Trim() <> "" Then
            Me.IsNewRecord = Boolean.Parse(isNewRecordText)
        
        End If

        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If (myCheckSum IsNot Nothing) AndAlso (myCheckSum.Trim <> "") Then
            Me.CheckSum = myCheckSum
        
        End If


    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' Stored before the base call so the values are part of the saved state.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        
        
        Return MyBase.SaveViewState()
    End Function

    


    Protected Overridable Sub RoleID_SelectedIndexChanged(ByVal sender As Object, ByVal args as EventArgs) 
        
		
		
    End Sub
    Protected Overridable Sub UserId0_SelectedIndexChanged(ByVal sender As Object, ByVal args as EventArgs) 
        
		
		
    End Sub

	Dim _DataSource As UserRoleRecord
    Dim _TotalPages As Integer
    Public Property TotalPages() As integer
        Get
            Return _TotalPages
        End Get

        Set(ByVal Value As integer)
           _TotalPages = Value
        End Set
    End Property
    
    Dim _PageIndex As integer
    Public Property PageIndex() as integer
        Get
            Return _PageIndex
        End Get
        Set(ByVal Value As integer)
            _PageIndex = Value
        End Set
    End Property
    
    Dim _PageSize As integer
    Public Property PageSize() as integer
        Get
            Return _PageSize
        End Get
        Set(ByVal Value As integer)
            _PageSize = Value
        End Set
    End Property
        
    ' Total Number of records in the View.
    Dim _TotalRecords As integer
    Public Property TotalRecords() As integer
        Get
           Return _TotalRecords
        End Get 
        Set(value As Integer)
          ' Pages are rounded up: 21 records with a page size of 10 give 3 pages. Set PageSize
          ' first, because with a PageSize of 0 TotalPages stays unchanged.
          If PageSize > 0 Then
            TotalPages = CInt(Math.Ceiling(value/PageSize))
          End If
           _TotalRecords = value
        End Set
    End Property
    
    Dim _DisplayLastPage As Boolean
    Public Property DisplayLastPage() As Boolean
        Get
           Return _DisplayLastPage
        End Get 
        Set(Value As Boolean)
          _DisplayLastPage = Value
        End Set 
    End Property


#End Region 
	
End Class
    
End Namespace
