' Binds one employment-history record to a set of form controls and writes the user's edits back
' to it. On each render, Control_PreRender can run LoadData, which takes the record from
' RecordUniqueId, from a key in the query string via CreateWhereClause, or starts a blank one. It
' then runs DataBind, which fills every field through its Set method and records IsNewRecord and
' RecordUniqueId. SaveData reloads the record, copies the control values into it through the Get
' methods, saves it if anything changed, and sets DataChanged and ResetData so the next PreRender
' reloads and rebinds. IsNewRecord, CheckSum and RecordUniqueId are kept in view state so they
' carry across postbacks, and Delete depends on the key that DataBind stored.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Add_EmploymentHistory

' Do not add any Style, JavaScript, event handlers or other HTML markup to the
' BaseEmploymentHistoryRecordControl class.  The HTML generated from the declarative markup
' for this control is rendered every time the base form is rendered. 
' Any functional additions to this class go in the EmploymentHistoryRecordControl
' class found in the non-Base file EmploymentHistoryRecordControl.vb.


Public Class BaseEmploymentHistoryRecordControl
         Inherits BaseApplicationRecordControl
        

		''' <summary>
		''' Exposes the EvaluateFormula overload that matches the delegate's signature, so
		''' data-source code can evaluate formulas through this control.
		''' </summary>
		Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region "Event Handlers"


        ' This event is raised when the control is instantiated. Do not write code in, or call this method. Use
        ' Control_Load to perform any logic that needs to be done on each round-trip.
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        End Sub

        ' The Page calls this event handler when the control is loaded. Use this method to perform any logic
        ' that needs to be performed on each round-trip.
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Setting the event handlers.
            AddHandler Me.ApplicantID.SelectedIndexChanged, AddressOf ApplicantID_SelectedIndexChanged
            ' Handlers attached at run time are not kept between requests, so the text boxes are
            ' wired again on every load. Each handler is an empty override point further down.
            AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
            AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
            AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
            AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
            AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
        End Sub
#End Region

#Region "Setters"

        ''' <summary>
        ''' Chooses the record in priority order: the key held in RecordUniqueId, then the key in
        ''' the query string, else a blank EmploymentHistoryRecord.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource, using viewstate or the database
            
            ' Load the data from the database 
            If(Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "")
                ' Load the data from the database using RecordUniqueId
                Me.DataSource = BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
                ' Returning here means a stored key always wins over the query string. After
                ' DataBind has run once, later postbacks reload by this key.
                Return
            End If
              
            ' Load the record using the key in the query string.
            Dim target As BaseClasses.Data.WhereClause = Me.CreateWhereClause()
                
            ' The reason I didn't handle this condition in CreateWhereClause
            ' is that there is code in the Load method
            ' that should not run if the condition below is satisfied. 
            If target Is Nothing OrElse Not target.RunQuery() Then
                ' With no usable key, a fresh unsaved record is bound, so the form opens for
                ' entering a new row.
                Me.DataSource = New EmploymentHistoryRecord()
                Return
            End If
         
            ' Page index 0 with page size 2 returns at most two rows, and only the first is used.
            Dim recList() As EmploymentHistoryRecord = BaseEmploymentHistoryTable.GetRecords(target, Nothing, 0, 2)
                
            If recList.Length = 0 Then
                ' When the key matches no row, RunQuery is switched off on the where clause and
                ' DataSource keeps whatever it held before this call.
                target.RunQuery = False
                Return
            End If
                
            ' A copy of the fetched row, not the row object itself, becomes the DataSource.
            Me.DataSource = CType(BaseClasses.Data.BaseRecord.Copy(recList(0), False), EmploymentHistoryRecord)
        End Sub

		' Populates the UI controls with the values from the DataSource.
		Public Overrides Sub DataBind()
			' The DataBind method binds the user interface controls to
			' the various fields for each record in the DataSource.  
			' The DataSource is filled with data in the LoadData method.
			MyBase.DataBind()
            
			' Session copies of control values are cleared before the fields are refilled from the
			' record.
			Me.ClearControlsFromSession()
            
			' Make sure that the DataSource is initialized.
			If Me.DataSource Is Nothing Then
				' Without a record nothing is bound, and IsNewRecord and RecordUniqueId keep their
				' previous values.
				Return
            End If
            
			' Call the Set methods for each controls on the panel
			
			SetApplicantID()
			' The label setters are empty override points, called in pairs with their field
			' setters.
			SetApplicantIDLabel()
			SetDateLeft()
			SetDateLeftLabel()
			SetDateStarted()
			SetDateStartedLabel()
			SetEmployerLocation()
			SetEmployerLocationLabel()
			SetEmployerName()
			SetEmployerNameLabel()
			SetJobTitle()
			SetJobTitleLabel()

            ' A record counts as new until its IsCreated flag shows otherwise. Delete does nothing
            ' while this stays True.
            Me.IsNewRecord = True
            
            If(DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).IsCreated) Then
                Me.IsNewRecord = False
                
                If DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID() IsNot Nothing
                    ' Storing the key as XML lets LoadData reload this same record on later
                    ' postbacks and lets Delete rebuild the key with KeyValue.XmlToKey.
                    Me.RecordUniqueId = DirectCast(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToXMLString()
                End If
            End If
		End Sub

		''' <summary>
		''' Fills the applicant quick selector and makes a click open the Applications
		''' quick-selector page as a popup. The value comes from the record if it exists, else from
		''' the formula URL("ApplicantID"). When that value matches no item by value or by display
		''' text, the matching Applications row is looked up by ID0 and inserted as the selected
		''' item with a readable caption.
		''' </summary>
		Public Overridable Sub SetApplicantID()
            
			Dim selectedValue As String = Nothing
            
			If Not Me.DataSource Is Nothing AndAlso CType(Me.DataSource, BaseClasses.Data.BaseRecord).IsCreated
                selectedValue = Me.DataSource.ApplicantID.ToString()
            Else
			    selectedValue = Me.EvaluateFormula("URL(""ApplicantID"")")
			End If
            
            If (selectedValue Is Nothing OrElse selectedValue = "") Then
                ' An empty value selects a placeholder item whose value is --PLEASE_SELECT--.
                MiscUtils.ResetSelectedItem(Me.ApplicantID, New ListItem(Me.Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
            
            End If
            Me.ApplicantID.SetFieldMaxLength(50)
            
			' Running query to pick up value
			If(selectedValue IsNot Nothing AndAlso selectedValue.Trim() <> "" AndAlso Not MiscUtils.SetSelectedValue(Me.ApplicantID, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(Me.ApplicantID, selectedValue))
                Dim filter As BaseClasses.Data.CompoundFilter = new BaseClasses.Data.CompoundFilter(BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator, Nothing)
                Dim target As BaseClasses.Data.WhereClause = new BaseClasses.Data.WhereClause()
				' A single filter, Applications.ID0 equal to the selected value. The ordering
				' passed below is empty and only one row is requested.
				filter.AddFilter(New BaseClasses.Data.ColumnValueFilter(BaseApplicationsTable.ID0, selectedValue, BaseClasses.Data.BaseFilter.ComparisonOperator.EqualsTo, False))
				target.AddFilter(filter, BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)
                
                Try
                    ' Any exception during the lookup is caught, and the selector keeps the state
                    ' set above.
                    Dim foreignKeyRecs As ApplicationsRecord() = BaseApplicationsTable.GetRecords(target, New BaseClasses.Data.OrderBy(false, false), 0, 1)
                    
                    If Not foreignKeyRecs Is Nothing AndAlso foreignKeyRecs.Length = 1
                        
                        Dim foreignKeyRec As ApplicationsRecord = foreignKeyRecs(0)
                        
                        Dim newValue As String = Nothing
                        Dim dfkaValue As String = Nothing
                    
                        ' Nothing is inserted when the Applications row has no ID0 value.
                        If foreignKeyRec.ID0Specified
                            
                            newValue = foreignKeyRec.ID0.ToString()
                    
                            ' Caption rule: use the display-as text from GetDFKA only when
                            ' ApplicantID is an expandable single-column foreign key with
                            ' display-as turned on. Otherwise, or when that text is empty, use the
                            ' formatted ID0, and if that is blank too, fall back to the raw ID.
                            ' For example, ID 42 without display-as shows as Format(ID0), or as 42
                            ' if that formats to blank.
                            Dim applyDisplayAsRefersTo As Boolean = EmploymentHistoryTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEmploymentHistoryTable.ApplicantID)
                            
                            If applyDisplayAsRefersTo AndAlso BaseEmploymentHistoryTable.ApplicantID.IsApplyDisplayAs
                                
                                dfkaValue = BaseEmploymentHistoryTable.GetDFKA(foreignKeyRec, BaseEmploymentHistoryTable.ApplicantID)
                                    
                            End If
                            
                            If(Not applyDisplayAsRefersTo or String.IsNullOrEmpty(dfkaValue))
                                dfkaValue = foreignKeyRec.Format(BaseApplicationsTable.ID0)
                            End If
                            If(dfkaValue Is Nothing OrElse dfkaValue.Trim() = "")
                                dfkaValue = newValue
                            End If
                    
                            ' Replaces the selection with an item whose value is the ID and whose
                            ' text is the caption, so the selector shows a name even for a value
                            ' that was not in its list.
                            MiscUtils.ResetSelectedItem(Me.ApplicantID, New ListItem(dfkaValue, newValue))
                            
                          
                        End If
                       
                    End If
                Catch ex As Exception
              
                End Try
                
            
            End If
			
			
            ' The target page path passes through the control's and then the page's expression
            ' handling before the query string is appended.
            Dim redirectUrl As String = Me.ModifyRedirectUrl("../Applications/Applications-QuickSelector.aspx","", True)
            
            redirectUrl = Me.Page.ModifyRedirectURL(redirectUrl, "", True)
            
            ' Every parameter except Target is encrypted. Target is the client ID of the selector
            ' that receives the pick, Formula builds the display text from LastName and FirstName,
            ' and IndexField names ID as the stored value. The empty value and caption match the
            ' placeholder used above.
            redirectUrl = redirectUrl & "?Target=" + CType(Me.ApplicantID, Control).ClientID + "&Formula=" + Me.Page.Encrypt("= LastName + "", "" + FirstName", True) + "&IndexField=" + Me.Page.Encrypt("ID", True) + "&EmptyValue=" + Me.Page.Encrypt("--PLEASE_SELECT--", True) + "&EmptyDisplayText=" + Me.Page.Encrypt(Me.Page.GetResourceValue("Txt:PleaseSelect"), True) + "&Mode=" + Me.Page.Encrypt("FieldValueSingleSelection", True) + "&RedirectStyle=" + Page.Encrypt("Popup", True)
			' AutoPostBack is written as lower-case true or false so it reads as a JavaScript
			' Boolean. The trailing return false stops the browser's own click handling.
			Me.ApplicantID.Attributes("onClick") = "initializePopupPage(this, '" + redirectUrl + "', " + Convert.ToString( Me.ApplicantID.AutoPostBack ).ToLower() + ", event); return false;"
            
		End Sub

        ''' <summary>
        ''' Shows DateLeft in the column's format, or the column default formatted the same way when
        ''' the record is missing or has no value. It also adds a browser-side formatter that runs
        ''' on each keystroke.
        ''' </summary>
        Public Overridable Sub SetDateLeft()
            
            
            
            ' The culture's short date pattern is placed inside a single-quoted script string, so
            ' its quote characters are removed, and it is lower-cased. For example, M/d/yyyy is
            ' sent as m/d/yyyy.
            Me.DateLeft.Attributes.Add( "onkeyup", "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() + "')") 
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateLeftSpecified Then
                Dim dateLeftValue As String = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseEmploymentHistoryTable.DateLeft)
                Me.DateLeft.Text = dateLeftValue
            Else
                Me.DateLeft.Text = BaseEmploymentHistoryTable.DateLeft.Format(BaseEmploymentHistoryTable.DateLeft.DefaultValue)
            End If
            AddHandler Me.DateLeft.TextChanged, AddressOf DateLeft_TextChanged
            
        End Sub

        ''' <summary>
        ''' Same pattern as SetDateLeft, applied to DateStarted: browser-side date formatting, then
        ''' the record's formatted value or the formatted column default.
        ''' </summary>
        Public Overridable Sub SetDateStarted()
            
            
            
            Me.DateStarted.Attributes.Add( "onkeyup", "DateFormat(this, '', event, '" + System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'","").ToLower() + "')") 
			
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.DateStartedSpecified Then
                Dim dateStartedValue As String = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseEmploymentHistoryTable.DateStarted)
                Me.DateStarted.Text = dateStartedValue
            Else
                Me.DateStarted.Text = BaseEmploymentHistoryTable.DateStarted.Format(BaseEmploymentHistoryTable.DateStarted.DefaultValue)
            End If
             AddHandler Me.DateStarted.TextChanged, AddressOf DateStarted_TextChanged
        End Sub

        ''' <summary>
        ''' Shows the record's formatted EmployerLocation, or the formatted column default when the
        ''' record is missing or has no value.
        ''' </summary>
        Public Overridable Sub SetEmployerLocation()
            
            
            
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerLocationSpecified Then
                Dim employerLocationValue As String = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseEmploymentHistoryTable.EmployerLocation)
                Me.EmployerLocation.Text = employerLocationValue
            Else
                Me.EmployerLocation.Text = BaseEmploymentHistoryTable.EmployerLocation.Format(BaseEmploymentHistoryTable.EmployerLocation.DefaultValue)
            End If
             AddHandler Me.EmployerLocation.TextChanged, AddressOf EmployerLocation_TextChanged
        End Sub

        ''' <summary>
        ''' Same value-or-default rule as SetEmployerLocation, applied to EmployerName.
        ''' </summary>
        Public Overridable Sub SetEmployerName()
            
            
            
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmployerNameSpecified Then
                Dim employerNameValue As String = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseEmploymentHistoryTable.EmployerName)
                Me.EmployerName.Text = employerNameValue
            Else
                Me.EmployerName.Text = BaseEmploymentHistoryTable.EmployerName.Format(BaseEmploymentHistoryTable.EmployerName.DefaultValue)
            End If
            AddHandler Me.EmployerName.TextChanged, AddressOf EmployerName_TextChanged
        End Sub

        ''' <summary>
        ''' Same value-or-default rule as SetEmployerLocation, applied to JobTitle.
        ''' </summary>
        Public Overridable Sub SetJobTitle()
            
            
            
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobTitleSpecified Then
                Dim jobTitleValue As String = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord).Format(BaseEmploymentHistoryTable.JobTitle)
                Me.JobTitle.Text = jobTitleValue
            Else
                Me.JobTitle.Text = BaseEmploymentHistoryTable.JobTitle.Format(BaseEmploymentHistoryTable.JobTitle.DefaultValue)
            End If
            AddHandler Me.JobTitle.TextChanged, AddressOf JobTitle_TextChanged
        End Sub

		''' <summary>
		''' Empty override point. DataBind calls it right after SetApplicantID.
		''' </summary>
		Public Overridable Sub SetApplicantIDLabel()
		End Sub

		Public Overridable Sub SetDateLeftLabel()
		End Sub

		Public Overridable Sub SetDateStartedLabel()
		End Sub

		Public Overridable Sub SetEmployerLocationLabel()
		End Sub

		Public Overridable Sub SetEmployerNameLabel()
		End Sub

		Public Overridable Sub SetJobTitleLabel()
		End Sub

        Public Overridable Sub ResetControl()
        End Sub


        ''' <summary>
        ''' The core overload that every other EvaluateFormula overload reaches. It reuses the given
        ''' evaluator or creates one, replaces its variables with the supplied dictionary, points it
        ''' at the given record or else at this control's DataSource, and evaluates. A Nothing
        ''' result becomes an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String, ByVal variables As Generic.IDictionary(Of String, Object), _
                ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String

            ' EvaluateFormula that takes in the formula a dataSource and key(used make the sessionstring), format, variables
            ' dictionary to be added to the Evaulator Variables collection, a flag indicating if the previous session should be used

            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If

            ' Variables are cleared first, so a reused evaluator never carries names over from an
            ' earlier call.
            e.Variables.Clear()
            If Not variables Is Nothing Then
                Dim iter As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()

                While iter.MoveNext()
                    e.Variables.Add(iter.Current.Key, iter.Current.Value)
                End While
            End If
    
            ' With no record passed in, formulas read fields of the bound DataSource, which is
            ' Nothing until LoadData or a caller sets it.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = DirectCast(Me.DataSource, BaseClasses.Data.BaseRecord)
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim val As Object = e.Evaluate(formula)

            If val Is Nothing Then
                Return ""
            End If

            ' Format is applied only when the formula does not format itself. For example, formula
            ' = Amount with format c goes through BaseFormulaUtilsGEN.Format, but = Format(Amount,
            ' "c") with format n returns the evaluated text as is. An empty formula with a format
            ' still gets the format applied.
            If(Not String.IsNullOrEmpty(format) AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0))
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(val, format)
            End If
            
            Return val.ToString()

        End Function

        ''' <summary>
        ''' Each shorter overload fills its missing arguments with Nothing and calls the
        ''' six-argument version. All of them pass True for includeDS except the overload that takes
        ''' includeDS directly.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String, ByVal variables As Generic.IDictionary(Of String, Object), _
                ByVal includeDS As Boolean) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)

        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, _
                ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)

        End Function


        ''' <summary>
        ''' Lets a caller supply its own evaluator. Because format is Nothing, the result is the
        ''' value's ToString text.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)

        End Function


        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String

            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)

        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String

            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)

        End Function


        
#End Region

#Region "Getters"

		''' <summary>
		''' Empty override point. Control_PreRender calls it inside the transaction before any
		''' reload.
		''' </summary>
		Public Overridable Sub RegisterPostback()
            
		End Sub
 
		''' <summary>
		''' Order matters. LoadData first fetches the stored record, or a blank one, so the parsed
		''' UI values land on it. GetUIData then overwrites its fields, and Save runs only when some
		''' field actually changed.
		''' </summary>
		Public Overridable Sub SaveData()
            ' The SaveData method calls the Get and Validate methods for all of the
            ' UI Web Controls loaded dynamically on the panel.
            Me.LoadData
            
            ' Validates the data in the UI controls
            Me.Validate()
            
			Me.GetUIData()
            
			' An unchanged record causes no database write.
			If (Me.DataSource.IsAnyValueChanged)
				
                ' Save record to database but do not commit
                ' Auditing information is recorded in Connection
                ' and will be committed when Connection is committed
                Me.DataSource.Save()
			 			
			End If
            
            ' Both flags are set even when nothing was saved, so the next PreRender reloads and
            ' rebinds after every save attempt.
            Me.DataChanged = True
            Me.ResetData = True
		End Sub


		''' <summary>
		''' Copies each control's value into the record through Parse in a fixed field order. If one
		''' Parse throws, the later fields are not read.
		''' </summary>
		Public Overridable Sub GetUIData() 
			
            
            Me.GetApplicantID()
			Me.GetDateLeft()
			Me.GetDateStarted()
			Me.GetEmployerLocation()
			Me.GetEmployerName()
			Me.GetJobTitle()
		End Sub

 		''' <summary>
 		''' Parses the selector's selected value from the request into ApplicantID using the
 		''' column's parsing rules.
 		''' </summary>
 		Public Overridable Sub GetApplicantID()
			' ApplicantID field
            Me.DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(Me.ApplicantID), BaseEmploymentHistoryTable.ApplicantID)
		 End Sub

        ''' <summary>
        ''' The column parser reads the text as typed, the counterpart of the Format call in
        ''' SetDateLeft.
        ''' </summary>
        Public Overridable Sub GetDateLeft()
            ' DateLeft field
            Me.DataSource.Parse(Me.DateLeft.Text, BaseEmploymentHistoryTable.DateLeft)
         End Sub

        Public Overridable Sub GetDateStarted()
            ' DateStarted field
            Me.DataSource.Parse(Me.DateStarted.Text, BaseEmploymentHistoryTable.DateStarted)
         End Sub

        Public Overridable Sub GetEmployerLocation()
            ' EmployerLocation field
            Me.DataSource.Parse(Me.EmployerLocation.Text, BaseEmploymentHistoryTable.EmployerLocation)
         End Sub

        Public Overridable Sub GetEmployerName()
            ' EmployerName field
            Me.DataSource.Parse(Me.EmployerName.Text, BaseEmploymentHistoryTable.EmployerName)
         End Sub

        Public Overridable Sub GetJobTitle()
            ' JobTitle field
            Me.DataSource.Parse(Me.JobTitle.Text, BaseEmploymentHistoryTable.JobTitle)
         End Sub

			  
#End Region

#Region "Helper Functions"
          
		''' <summary>
		''' Builds a where clause on ID0 from the encrypted EmploymentHistory query-string value. It
		''' returns Nothing when the parameter is missing or decrypts to blank, which makes LoadData
		''' bind a blank record.
		''' </summary>
		Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            ' This CreateWhereClause is used for loading a record when
            ' only the key is available and is used when
            ' the class is used a Control in a Panel
            
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
            ' The inner filter on the shared table instance is cleared first, so a filter left by
            ' other code does not narrow this lookup.
            Dim wc As BaseClasses.Data.WhereClause = new BaseClasses.Data.WhereClause()

			Dim EmploymentHistory_ID0 As String = Me.Page.Request.QueryString("EmploymentHistory")
			If EmploymentHistory_ID0 Is Nothing OrElse EmploymentHistory_ID0.trim = "" Then
			    Return Nothing 
			End If
			' decrypt value
			EmploymentHistory_ID0 =  Page.Decrypt(EmploymentHistory_ID0)
			' make sure the value is not nothing
			If EmploymentHistory_ID0 Is Nothing OrElse EmploymentHistory_ID0.trim = "" Then
				Return Nothing
			End If

			' This is stored before the key form is checked, so the session receives the decrypted
			' text whether it is an XML key or a plain ID.
			HttpContext.Current.Session("QueryString in Add-EmploymentHistory") = EmploymentHistory_ID0
 			' An XML key is unpacked and its ID0 column value is used. Any other text is used
 			' directly as the ID0 value, so a decrypted 17 filters ID0 = 17.
 			If(KeyValue.IsXmlKey(EmploymentHistory_ID0))
                Dim pkValue As KeyValue = KeyValue.XmlToKey(EmploymentHistory_ID0)

			    wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BaseEmploymentHistoryTable.ID0))
			Else
				' The passed key is the Connection String
			    wc.iAND(BaseEmploymentHistoryTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, EmploymentHistory_ID0)
			End If
            
		    Return wc


		End Function

          
		''' <summary>
		''' Search and type-ahead variant. It clears the table's inner filter and returns an empty
		''' where clause, so its four arguments do not narrow the results.
		''' </summary>
		Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As BaseClasses.Data.WhereClause
		' This CreateWhereClause is used for getting suggestions or search results when
		' the class is used a Control of a Search Panel or has an Auto Type Ahead control.
		    
		    ' Use searchText, fromSearchControl, AutoTypeAheadSearch and AutoTypeAheadWordSeparators 
            ' to define the where clause
         
            EmploymentHistoryTable.Instance.InnerFilter = Nothing
			Dim wc As BaseClasses.Data.WhereClause = new BaseClasses.Data.WhereClause()
            
			Return wc
        End Function

#End Region

#Region "Suggestions Functions"

        ''' <summary>
        ''' Shorthand that leaves any HTML in the texts as given.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean 
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Decides whether resultItem matches prefixText under the type-ahead search mode, then
        ''' cuts a window of about columnLength characters around the match in the chosen display
        ''' style. The window is trimmed to the line holding the match and added to resultList
        ''' unless it is empty or already present. Returns True only when something was added.
        ''' </summary>
        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            If stripHTML Then
                ' Stripping markup from both texts lets the prefix match the visible text of an
                ' item that contains tags.
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' Finds the first position case-insensitively, using the current culture's
            ' upper-casing, or -1 when the prefix is absent. For example, prefix web in Senior Web
            ' Developer gives 7.
            Dim foundAt As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).indexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim result As String = ""
            Dim foundAtWordsStart As Boolean = False
            Dim haveReturnValue As Boolean = False
            
            ' In word-start mode a match at position 0 already qualifies. Otherwise the separators
            ' and the escaped prefix are joined into one regex, so the separators act as pattern
            ' syntax and the prefix is matched as literal text.
            If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundAt <> 0) Then
               
                ' For example, with separators [\s] and prefix web, the first hit in Senior Web
                ' Developer is the space before Web, at 6.
                Dim pattern As Regex = New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                
                If pattern.IsMatch(resultItem) Then
                    
                    foundAt = pattern.Match(resultItem).index
                    foundAtWordsStart = True
                    
                End If
                
                ' When the separator match does not land on a space, the start moves back over the
                ' run of non-space characters before the separator, so the whole word is shown.
                If foundAt >= 0 AndAlso resultItem(foundAt).ToString() <> " " Then
                    Dim pattern1 As Regex = New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
                    If pattern1.IsMatch(resultItem) Then
                    
                        foundAt = pattern1.Match(resultItem).index
                        foundAtWordsStart = True
                        
                    End If
                
                End If
                
            End If
            
            ' An item qualifies when the prefix starts it, starts a word in word-start mode, or
            ' appears anywhere in anywhere mode. Otherwise nothing is added and False is returned.
            If foundAt = 0 Or foundAtWordsStart Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
               
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    ' In beginning style with anywhere mode, the start moves back to the first
                    ' non-space character of the word holding the match. For example, Senior Web
                    ' Developer with prefix web and columnLength 20 gives foundAt 7, and 20 − 7 =
                    ' 13 ≤ 20, so the result is Web Developer. With columnLength 10, a whole-word
                    ' window from 7 to 17 is taken instead.
                    Dim pattern As Regex = New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                    
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                        If pattern.IsMatch(resultItem) Then
                            
                            foundAt = pattern.Match(resultItem).index
                            foundAtWordsStart = True
                            
                        End If
                    End If
                    If Len(resultItem) - foundAt <= columnLength Then
                        If foundAt = 0 Then
                            result = resultItem
                        Else
                            result = resultItem.Substring(foundAt)
                        End If
                    Else
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundAt, foundAt + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' CInt rounds halves to even, so columnLength 10 gives 5, 15 gives 8, and 5
                    ' gives 2.
                    Dim approxAtMiddle As Integer = CInt(columnLength / 2)
                    
                    If Len(resultItem) <= columnLength Then
                        
                        result = resultItem
                        
                    Else
                        
                        ' Three windows are possible. A match reaching the end, or starting less
                        ' than half a column from the end, takes the last columnLength characters.
                        ' A match within the first half column takes the first columnLength
                        ' characters. Any other match is centred, starting half a column before
                        ' it.
                        If foundAt + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundAt < approxAtMiddle Then
                            
                            result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                        
                        ElseIf foundAt <= approxAtMiddle Then
                            
                            result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                        
                        Else
                            
                            result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundAt - approxAtMiddle, foundAt - approxAtMiddle + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                    
                        
                        End If
                    
                    End If
                    
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim pattern As Regex = New Regex("\s", RegexOptions.IgnoreCase)
                    
                    ' The end point moves to the first whitespace after the end of the match, or to the
                    ' end of the item. The text shown then ends on the matched word.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundAt, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' For example, with Senior Web Developer, prefix web and foundAt 7, the prefix
                    ' is found at 7, so the end is 10. The space at 10 becomes foundAt, and with
                    ' columnLength 20 the result is Senior Web. Math.Max keeps the end at least
                    ' one past foundAt.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundAt + 1) Else endOfMatch = foundAt + 1
                    If pattern.IsMatch(resultItem, endOfMatch) Then
                        foundAt = pattern.Match(resultItem, endOfMatch).index
                    Else
                        foundAt = resultItem.Length
                    End If
                
                    If foundAt > Len(resultItem) Then
                        foundAt = Len(resultItem)
                    End If
                    ' A short enough text is shown from its start. Otherwise a whole-word window
                    ' of columnLength is taken, ending where the matched word ends.
                    If foundAt <= columnLength Then
                        
                        result = resultItem.Substring(0, foundAt)
                        
                    Else
                        
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundAt - columnLength, foundAt, BaseClasses.Utils.StringUtils.Direction.Backward)
                
                    End If

                End If
                
                ' The chosen window may have cut the prefix off, and such an item is rejected with
                ' False.
                Dim patternIndex As Integer = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
            
                If patternIndex < 0 Then
                    Return False
                End If
            
                ' The result is trimmed to the single line holding the match, first by cutting at
                ' the first line break at or after the match.
                Dim pattern1 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
                Dim end1 As Integer = -1
            
                If pattern1.IsMatch(result, patternIndex) Then
                    end1 = pattern1.Match(result, patternIndex).index
                End If
            
                If end1 > -1 Then
                    result = result.Substring(0, end1)
                End If
            
                ' RightToLeft searches leftward from the match position, so this finds the last
                ' line break before the match and keeps only what follows it. For example, Line
                ' one, a line feed, then Web team, with the match at 9, keeps Web team.
                Dim pattern2 As Regex = New Regex("(" & vbCrLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                Dim end2 As Integer = -1
            
                If pattern2.IsMatch(result, patternIndex) Then
                    end2 = pattern2.Match(result, patternIndex).index
                End If

                If end2 > -1 Then
                    result = result.Substring(end2 + pattern2.Match(result, patternIndex).Length)
                End If
            
                ' Duplicates are skipped, so the same caption from two rows appears once.
                If Not String.IsNullOrEmpty(result) AndAlso Not resultList.Contains(result) Then
                    resultList.Add(result)
                    haveReturnValue = True
                End If
            End If
            
            Return haveReturnValue
        End Function
#End Region

#Region "Validate"

        ' Validates the data in the UI controls
        Public Overridable Sub Validate()
            ' The Validate method is called when the user clicks a validated control
            ' such as Save.  The LoadData is NOT called before the Validate method is
            ' called.  As a result, the DataSource will contain values from the last roundtrip.
            ' This allows you to validate the data entered by the user.
            
		End sub
 
#End Region
          
#Region "Delete"

		''' <summary>
		''' Does nothing for a record that is still new. Otherwise it rebuilds the key from the XML
		''' that DataBind stored in RecordUniqueId and deletes that row through the table.
		''' </summary>
		Public Overridable Sub Delete() 
            If Me.IsNewRecord Then
                Return
            End If
              
            Dim pkValue As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
           
            BaseEmploymentHistoryTable.DeleteRecord(pkValue)
        End Sub
#End Region

#Region "Shortcut Functions"

' The following code takes care of the parameters in the postback.

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Everything here runs inside one transaction, opened by StartTransaction and closed
            ' in Finally whether or not an exception occurs.
            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
               
                ' Reloads only when the page has no error and something calls for it: a browser
                ' refresh, or DataChanged or ResetData as set by SaveData. When the page has an
                ' error, the controls keep what the user typed.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    
                    Me.LoadData()
                    Me.DataBind()
                   
                    
                End If
                
            Catch ex As Exception
				' Any failure is shown to the user as a script alert carrying the exception
				' message, and the request still completes.
				Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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
        ''' Base state is loaded first because ViewState is only filled by that call. Missing or
        ''' blank values leave the current IsNewRecord and CheckSum unchanged.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		    MyBase.loadViewState(savedState) 
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim() <> ""
                ' IsNewRecord is stored as the text True or False, which Boolean.Parse reads back.
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            
            Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
            
            If checkSumValue IsNot Nothing AndAlso checkSumValue.Trim() <> ""
                Me.CheckSum = checkSumValue
            End If

        End Sub

        Protected Overrides Function SaveViewState() As Object
           
            ' Values are written to ViewState before the base call so that they are part of the
            ' state it returns.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState
        End Function

        
           ''' <summary>
           ''' Empty change handlers wired in Control_Load. Override them to react to edits.
           ''' </summary>
           Protected Overridable Sub ApplicantID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
           Protected Overridable Sub DateLeft_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
           Protected Overridable Sub DateStarted_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
           Protected Overridable Sub EmployerLocation_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
           Protected Overridable Sub EmployerName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
           Protected Overridable Sub JobTitle_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
               
           End Sub
            
            
#End Region  

#Region "Properties"
        
		Public Overridable Property PreviousUIData() As System.Collections.Hashtable
		    Get
		        Return Me._PreviousUIData
		    End Get
		    Set(ByVal value As System.Collections.Hashtable)
		        Me._PreviousUIData = value
		    End Set
		End Property
		Private	_PreviousUIData As New System.Collections.Hashtable 

		''' <summary>
		''' Held in view state so the record key survives postbacks. DataBind writes it, and
		''' LoadData, GetRecord and Delete read it.
		''' </summary>
		Public Property RecordUniqueId() As String
			Get
				Return CType(Me.ViewState("BaseEmploymentHistoryRecordControl_Rec"), String)
			End Get
			Set(ByVal value As String)
				Me.ViewState("BaseEmploymentHistoryRecordControl_Rec") = value
			End Set
		End Property
        
		''' <summary>
		''' Typed view of the record bound to this control. The getter casts the stored object to
		''' EmploymentHistoryRecord.
		''' </summary>
		Public Property DataSource() As EmploymentHistoryRecord 
			Get
				Return CType(Me._DataSource, EmploymentHistoryRecord)
			End Get
			Set(value As EmploymentHistoryRecord )
				Me._DataSource = value
			End Set
		End Property 
		' To customize, override this method in EmploymentHistoryRecordControl.
		#Region "Private members for Paging, Sorting, CheckSUm, PreviousData, etc of child table if any"
        Private _checkSum As String
        
        ''' <summary>
        ''' Carried across postbacks through view state by SaveViewState and LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal Value As String)
                Me._checkSum = Value
            End Set
        End Property

        
	    ' Total pages for the related child table, if any
	    Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal Value As Integer)
                Me._TotalPages = Value
            End Set

	    End Property
	    ' The child table will be displayed from this page
	    Private _PageIndex As Integer
	    Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                Me._PageIndex = Value
            End Set

	    End Property
	    ' Page size
	    Private _PageSize As Integer
	    Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal Value As Integer)
                Me._PageSize = Value
            End Set

	    End Property
 
	    ' Total records for the related child table, if any
	    Private _TotalRecords As Integer
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
	        Set(ByVal Value As Integer)
			    ' TotalPages is derived here, so PageSize must be set before TotalRecords. For
			    ' example, 25 records with page size 10 give Ceiling(2.5) = 3 pages. With page
			    ' size 0, TotalPages is left unchanged.
			    If PageSize > 0 Then
                    TotalPages = CInt(Math.Ceiling(value / PageSize))
				End If
                Me._TotalRecords = Value
            End Set
        End Property

        Private _DisplayLastPage As Boolean
	    Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal Value As Boolean)
                Me._DisplayLastPage = Value
            End Set

	    End Property
		#End Region 

#End Region

#Region "Helper Properties"
        
        Public ReadOnly Property ApplicantID() As BaseClasses.Web.UI.WebControls.QuickSelector
            Get
                ' Each access searches the control tree by ID. A missing control gives Nothing,
                ' and a control of another type raises an InvalidCastException.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantID"), BaseClasses.Web.UI.WebControls.QuickSelector)
            End Get
        End Property
          
        Public ReadOnly Property ApplicantIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicantIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property DateLeft() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeft"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property DateLeftLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateLeftLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property DateStartedLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStartedLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property EmployerLocation() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocation"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property EmployerLocationLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerLocationLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property EmployerName() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerName"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property EmployerNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmployerNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property JobTitle() As System.Web.UI.WebControls.TextBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitle"), System.Web.UI.WebControls.TextBox)
            End Get
        End Property
          
        Public ReadOnly Property JobTitleLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobTitleLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
          
#End Region

#Region "Helper Methods"

        ''' <summary>
        ''' The three-argument form passes the URL to the page's expression evaluator with this
        ''' control as context.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        ''' <summary>
        ''' The four-argument form uses this control's own EvaluateExpressions, which picks an
        ''' overload based on includeSession.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        ''' <summary>
        ''' Resolves the record first. A URL holding a { placeholder cannot be filled without a
        ''' record, so that case raises the localized Err:RecDataSrcNotInitialized message. A URL
        ''' without braces is evaluated even when no record is available.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As EmploymentHistoryRecord = Nothing

            ' An exception from GetRecord leaves rec as Nothing, which the check below handles.
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' Record is not available
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
	                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As EmploymentHistoryRecord = Nothing

            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' Record is not available
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                    ' Localization.
	                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            ' With includeSession False, the five-argument overload is called with False.
            ' Otherwise it makes the same four-argument call as the method above.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

        ''' <summary>
        ''' When DataSource and RecordUniqueId are unset, a new empty record is returned, but it is
        ''' not stored in DataSource.
        ''' </summary>
        Public Overridable Function GetRecord() As EmploymentHistoryRecord
            ' Lookup order matches LoadData: the bound record, then the stored key, then a blank
            ' record.
            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' With a stored key but no bound record, each call queries the table again, and
                ' the result is not kept.
                Return BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Return New EmploymentHistoryRecord()
        End Function

		Public Shadows ReadOnly Property Page() As BaseApplicationPage
		    Get
		        ' DirectCast throws if the hosting page is not a BaseApplicationPage, and every
		        ' member here that uses Page depends on this typed view.
		        Return DirectCast(MyBase.Page, BaseApplicationPage)
		    End Get
		End Property

#End Region
    
    
End Class
  
End Namespace
