' Shows one applicant record as a row of a grouped applications table, with nested education and
' employment-history tables. LoadData picks the record: it fetches the one named by
' RecordUniqueId, or makes a new, unsaved one. DataBind then writes formatted, HTML-encoded values
' into child controls found by ID and binds the nested tables. PreRender reloads and rebinds when
' the page is refreshed or when DataChanged or ResetData is set. Delete and Save set the same
' flags on the parent ApplicationsTableControl so it rebinds too. RecordUniqueId, IsNewRecord and
' CheckSum live in ViewState, so a postback can find the record again.
#Region "Imports statements"

Option Strict On
Imports BaseClasses.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Group_By_Applications_Table

''' <summary>
''' Everything the row shows is rebuilt from the record key kept in ViewState. The child controls
''' are looked up by ID on each access rather than held in fields, so the markup must contain
''' controls with these IDs and types.
''' </summary>
Public Class BaseApplicationsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl


#Region "Control Event Handlers"

	  ''' <summary>
	  ''' Hands this row's EvaluateFormula to the data layer as a
	  ''' DataSource.EvaluateFormulaDelegate. Of the overloads below, the one bound is the one whose
	  ''' signature matches that delegate type.
	  ''' </summary>
	  Public EvaluateFormulaDelegate As New DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
		
''' <summary>
''' Empty handler, wired to Init and left overridable so a subclass can hook the event.
''' </summary>
Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    
        	
End Sub
	
Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    
    
            ' The onClick script returns the result of a browser confirm(), so a Cancel returns
            ' false and stops the postback. DeleteRowButton_Click then runs only after the user
            ' confirms. The prompt text comes from the DeleteRecordConfirm resource.
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
        

            ' Handlers added with AddHandler are not kept across requests, so they are attached
            ' again on every Load. ASP.NET raises postback events after Load, so the click still
            ' reaches its handler.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
					
			
		        

            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
					
			
		        

            AddHandler Me.ExpandRowButton.Click, AddressOf ExpandRowButton_Click
					
			
		        

            ' JobOpeningID is a LinkButton, so its Click handler takes plain EventArgs, while the
            ' image buttons above take ImageClickEventArgs.
            AddHandler Me.JobOpeningID.Click, AddressOf JobOpeningID_Click
					
			
		
        	
End Sub

		
#End Region

#Region "Event Handler Delegates; Do not modify the following code"


#End Region

#Region "Methods; Do not modify the following code"

	''' <summary>
	''' Picks the record the row will show. A non-blank RecordUniqueId is read back from the table.
	''' A missing or blank one gives a new, empty ApplicationsRecord. For example, an ID of "  "
	''' trims to empty and gives the new record.
	''' </summary>
	Public Overridable Sub LoadData()
	
        ' Checking for Nothing first keeps Trim from running on a null string.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim() <> "" Then
            ' Returns at once so a fetched record is never replaced by the new-record fallback
            ' below.
            Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
		
        ' Create a new record
        
		Me.DataSource = New ApplicationsRecord()
		
        
            
	End Sub

	''' <summary>
	''' Binds the record to the display. In order: base binding, clearing session-saved control
	''' values, a stop if there is no record, filling each field, fixing IsNewRecord and
	''' RecordUniqueId, and last the nested tables.
	''' </summary>
	Public Overrides Sub DataBind()
		MyBase.DataBind()

		' Runs before the DataSource check, so session-saved values are cleared even when there is
		' no record to show.
		Me.ClearControlsFromSession()

		' Make sure that the DataSource is initialized.
		If Me.DataSource Is Nothing Then
			' With no record, the field setters, the key update and the child tables are all
			' skipped, and the controls keep their earlier text.
			return
		End If
		
		' Setup the output of each control.
		Me.SetAddress()		
		' The setters are independent of one another, and each checks DataSource itself, so their
		' order does not change the output.
		Me.SetAddressLabel()
		Me.SetApplicationsTabContainer()
		Me.SetAvaliableToStart()		
		Me.SetAvaliableToStartLabel()
		Me.SetCity()		
		Me.SetEmailAddress()		
		Me.SetEmailAddressLabel()
		Me.SetFirstName()		
		Me.SetFirstNameLabel()
		Me.SetGoogleMap()
		Me.SetHomePhone()		
		Me.SetHomePhoneLabel()
		Me.SetJobOpeningID()		
		Me.SetJobOpeningIDLabel()
		Me.SetPhoto()
		Me.SetSSN()		
		Me.SetSSNLabel()
		Me.SetState()		
		Me.SetWorkPhone()		
		Me.SetWorkPhoneLabel()
		Me.SetZIP()
		Me.SetDeleteRowButton()
		Me.SetEditRowButton()
		Me.SetExpandRowButton()

        ' IsNewRecord starts as True and becomes False only for a record whose IsCreated is set.
        ' Delete reads this flag and does nothing for a new row.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            
		    If Not Me.DataSource.GetID() Is Nothing Then
		        ' Stores the key in XML form. Delete reads it back with KeyValue.XmlToKey, and
		        ' LoadData uses it to fetch the record on the next postback.
		        Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
		    End If
		
        End If
        
		Dim IsAnyChildPrimaryKeyNull As Boolean = False

			' Set up any controls on the panels that are child tables and views.
		Me.SetEducationTableControl()
		' The nested tables are bound only after this row's key and new-record state are settled.
		Me.SetEmploymentHistoryTableControl()
				
	End Sub 'DataBind


	' Setup the output of each control.
	
	Public Overridable Sub SetAddress()
		    
        ' Every plain text field here follows this pattern. When the column has a value, it is
        ' formatted by the record and then HTML-encoded. Otherwise the column's default value is
        ' formatted and shown instead.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.Address)
			' A Literal writes its Text as is, so encoding makes characters such as < and & show
			' up as text rather than being read as markup.
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.Address.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
       
        End If
        
	    ' Empty or whitespace text becomes &nbsp;, so the Literal renders a visible cell instead
	    ' of nothing.
	    If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim() = "" Then
            Me.Address.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the AvaliableToStart column. The value is formatted by the
	''' record's own Format for that column.
	''' </summary>
	Public Overridable Sub SetAvaliableToStart()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.AvaliableToStart.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
       
        End If
        
	    ' A blank result from either branch becomes &nbsp;, so the cell is never empty when
	    ' rendered.
	    If Me.AvaliableToStart.Text Is Nothing OrElse Me.AvaliableToStart.Text.Trim() = "" Then
            Me.AvaliableToStart.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the City column.
	''' </summary>
	Public Overridable Sub SetCity()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.City)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.City.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
       
        End If
        
	    If Me.City.Text Is Nothing OrElse Me.City.Text.Trim() = "" Then
            Me.City.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the EmailAddress column. The address is shown as encoded text,
	''' not as a link.
	''' </summary>
	Public Overridable Sub SetEmailAddress()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.EmailAddress.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
       
        End If
        
	    If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim() = "" Then
            Me.EmailAddress.Text = "&nbsp;"
        End If
            
	End Sub 

	Public Overridable Sub SetFirstName()
		    
        ' This branch tests IsCreated instead of a Specified flag, because the shown value
        ' combines two columns. A new, unsaved record therefore shows the FirstName default
        ' instead.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then 
            ' Joins the two name columns with one space. For example, FirstName "Ann" and LastName
            ' "Lee" give "Ann Lee", which is then encoded.
            Dim formulaValue As String = Me.EvaluateFormula("FirstName + "" "" + LastName", Me.DataSource)
		    ' HTML encode the display value.
		    formulaValue = HttpUtility.HtmlEncode(formulaValue)	
		    Me.FirstName.Text = formulaValue
                
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
       
        End If
            
	    ' If both name parts are empty the formula yields " ", which trims to empty and becomes
	    ' &nbsp;.
	    If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim() = "" Then
            Me.FirstName.Text = "&nbsp;"
        End If
        
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the HomePhone column.
	''' </summary>
	Public Overridable Sub SetHomePhone()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.HomePhone.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
       
        End If
        
	    If Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim() = "" Then
            Me.HomePhone.Text = "&nbsp;"
        End If
            
	End Sub 

	Public Overridable Sub SetJobOpeningID()
		    
        ' Unlike the plain fields, the job-opening value may be replaced by text from the related
        ' table before it is shown.
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobOpeningIDSpecified Then
            Dim displayValue As String = ""
            Dim isExpandableNonCompositeForeignKey As Boolean

            ' Asks the table definition whether JobOpeningID is a single-column foreign key that
            ' can be expanded to a display column of the linked table.
            isExpandableNonCompositeForeignKey = JobApplicationSystem.Business.ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
            
            If isExpandableNonCompositeForeignKey = True AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs Then 'Display Column instead of FK
                ' The linked record's display text is used only when expansion is possible and the
                ' column is marked to apply its display setting. If the lookup returns Nothing,
                ' the formatted ID is used instead. For example, an ID of 7 with no match shows
                ' the formatted 7.
                displayValue = BaseApplicationsTable.GetDFKA(Me.DataSource.JobOpeningID.ToString(), ApplicationsTable.JobOpeningID, Nothing)
                If displayValue Is Nothing Then
                    displayValue = Me.DataSource.Format(ApplicationsTable.JobOpeningID)
                End If
            Else
                ' Without expansion, the raw ID value is shown as its ToString form.
                displayValue = Me.DataSource.JobOpeningID.ToString()
            End If
            Me.JobOpeningID.Text = HttpUtility.HtmlEncode(displayValue)
			' The tooltip strips "<wbr/>" markers that may be in the display text. Unlike the
			' other fields, this text is not replaced with &nbsp; when empty.
			Me.JobOpeningID.ToolTip = "Go to " & displayValue.Replace("<wbr/>", "")
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.JobOpeningID.Text = ApplicationsTable.JobOpeningID.Format(ApplicationsTable.JobOpeningID.DefaultValue)
       
        End If
	    
	    
	End Sub 

	Public Overridable Sub SetPhoto()
		    
        ' The thumbnail and its hover popup are set up only when the record has a photo. Otherwise
        ' the image is hidden, so a row never shows a broken image.
        If not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                
		' Fire javascript to show a popup image
		Me.Photo.Attributes.Add("onclick", "gPersist=true;")
		Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
		' The alt text for the popup starts as the encoded name of the Photo column.
		Dim altText As String = HttpUtility.HtmlEncode(ApplicationsTable.Photo.Name)
		If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
			altText = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
		End If
		' Builds the hover script. It saves the mouse position, then passes delayRolloverPopup a
		' PageMethods.GetImage call with five string arguments: the encrypted table name, the
		' encrypted URL-encoded record ID, the encrypted column name, the alt text, and the Close
		' caption, plus the literal arguments shown. Inner quotes are escaped twice because the
		' call is itself a quoted string inside the attribute.
		Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Applications", True) & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()), True) & "\"", \""" & Me.Page.Encrypt("Photo", True) & "\"", \""" & NetUtils.EncodeStringForHtmlDisplay(altText.Substring(0, altText.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
		' The thumbnail URL carries the encrypted table, column and record key, with the key in
		' ToXmlString form. The popup call above uses the ToString form of the same ID.
		Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString(), True), 100)
            Me.Photo.Visible = True
        
        Else
                
            Me.Photo.Visible = False
       
        End If
        
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the SSN column. The formatted value is shown in full.
	''' </summary>
	Public Overridable Sub SetSSN()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.SSN)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.SSN.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
       
        End If
        
	    If Me.SSN.Text Is Nothing OrElse Me.SSN.Text.Trim() = "" Then
            Me.SSN.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the State column.
	''' </summary>
	Public Overridable Sub SetState()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.State)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.State.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.State.Text = ApplicationsTable.State.Format(ApplicationsTable.State.DefaultValue)
       
        End If
        
	    If Me.State.Text Is Nothing OrElse Me.State.Text.Trim() = "" Then
            Me.State.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the WorkPhone column.
	''' </summary>
	Public Overridable Sub SetWorkPhone()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.WorkPhone.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
       
        End If
        
	    If Me.WorkPhone.Text Is Nothing OrElse Me.WorkPhone.Text.Trim() = "" Then
            Me.WorkPhone.Text = "&nbsp;"
        End If
            
	End Sub 

	''' <summary>
	''' Same flow as SetAddress, for the ZIP column. This is the last of the plain text setters
	''' called by DataBind.
	''' </summary>
	Public Overridable Sub SetZIP()
		    
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
                
			' HTML encode the display value.
			Dim dataVal As String = Me.DataSource.Format(ApplicationsTable.ZIP)
			dataVal = HttpUtility.HtmlEncode(dataVal)
			Me.ZIP.Text = dataVal
			
        Else
                
            ' Since the database value is null, set UI control value to the default value 
            Me.ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
       
        End If
        
	    If Me.ZIP.Text Is Nothing OrElse Me.ZIP.Text.Trim() = "" Then
            Me.ZIP.Text = "&nbsp;"
        End If
            
	End Sub 


	''' <summary>
	''' Empty label setters leave the label with the text it already has. A subclass can override
	''' one to compute it.
	''' </summary>
	Public Overridable Sub SetAddressLabel()
			
	End Sub

	Public Overridable Sub SetAvaliableToStartLabel()
			
	End Sub

	Public Overridable Sub SetEmailAddressLabel()
			
	End Sub

	Public Overridable Sub SetFirstNameLabel()
		    
        ' The formula is just a quoted string literal, so it always evaluates to the fixed caption
        ' Name.
        Me.FirstNameLabel.Text = EvaluateFormula("""Name""")
	End Sub 

	Public Overridable Sub SetGoogleMap()
		    
        ' Joins Address, City and State with commas and passes them, with 200 and 150, to the
        ' GoogleMap formula function. The result is assigned without HtmlEncode, so any markup it
        ' returns is rendered as markup.
        Me.GoogleMap.Text = EvaluateFormula("GoogleMap(Address + "","" + City + "","" + State,200,150,null,null)")
	End Sub 

	Public Overridable Sub SetHomePhoneLabel()
			
	End Sub

	Public Overridable Sub SetJobOpeningIDLabel()
			
	End Sub

	Public Overridable Sub SetSSNLabel()
		    
        Me.SSNLabel.Text = EvaluateFormula("""Social Security""")
	End Sub 

	Public Overridable Sub SetWorkPhoneLabel()
			
	End Sub

	' Show or hide pages based on display setting
	Public Overridable Sub SetApplicationsTabContainer()
	 
    ' Reads the TabVisible query value through the URL formula and compares it without regard to
    ' case. "True" shows the container and "FALSE" hides it. Any other value, or none, leaves its
    ' visibility unchanged.
    If Me.EvaluateFormula("URL(""TabVisible"")").ToLower() = "true" Then
            Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTabContainer").Visible = True
    ElseIf  Me.EvaluateFormula("URL(""TabVisible"")").ToLower() = "false" Then
            Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTabContainer").Visible = False
    End If

	End Sub 'SetApplicationsTabContainer

	''' <summary>
	''' Loads and binds the nested education table only when it is visible, so a hidden table does
	''' no data access.
	''' </summary>
	Public Overridable Sub SetEducationTableControl()
		
		If Me.EducationTableControl.Visible Then
			Me.EducationTableControl.LoadData()
			Me.EducationTableControl.DataBind()
		End If
	
	End Sub 
	''' <summary>
	''' Same rule as the education table: a hidden employment-history table is neither loaded nor
	''' bound.
	''' </summary>
	Public Overridable Sub SetEmploymentHistoryTableControl()
		
		If Me.EmploymentHistoryTableControl.Visible Then
			Me.EmploymentHistoryTableControl.LoadData()
			Me.EmploymentHistoryTableControl.DataBind()
		End If
	
	End Sub 

	''' <summary>
	''' All the other overloads end here. It takes the given evaluator or makes a new one, sets its
	''' variables, data source and calling control, runs the formula, and turns the result into a
	''' string.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
		If e Is Nothing Then
			e = New FormulaEvaluator(Nothing)
		End If

		' Clearing first means a reused evaluator holds only the variables passed in this call.
		e.Variables.Clear()

		Dim resultObj As Object

		' Add variables for formula evaluation
		If variables IsNot Nothing Then
			Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
			While enumerator.MoveNext()
				e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
			End While
		End If

		' A Nothing record argument means the row's own DataSource, so field names in the formula
		' refer to the current applicant.
		If dataSourceForEvaluate Is Nothing Then
			e.DataSource = Me.DataSource
		Else
			e.DataSource = dataSourceForEvaluate
		End If

		' Define the calling control.
		e.CallingControl = Me

		resultObj = e.Evaluate(formula)
		If resultObj Is Nothing Then
			' A Nothing result becomes an empty string, so callers such as
			' SetApplicationsTabContainer can call ToLower on it directly.
			Return ""
		End If

		' The format string is applied only when the formula does not already contain "Format(".
		' For example, format "c" with formula "Salary" goes through BaseFormulaUtilsGEN.Format,
		' while "Format(Salary, ...)" is returned as the evaluator produced it.
		If Not String.IsNullOrEmpty(format) Then
			If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
				Return BaseFormulaUtilsGEN.Format(resultObj, format)
			End If
		End If

		Return resultObj.ToString()
	End Function

	''' <summary>
	''' Shorter overloads fill in the missing arguments: includeDS defaults to True, format and
	''' variables to Nothing, and the evaluator to a new one.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
	End Function

	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
	End Function

	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
		Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
	End Function

	''' <summary>
	''' Evaluates against the row's own DataSource with no format or variables, and passes includeDS
	''' through.
	''' </summary>
	Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
	End Function

	'Overload without includeDS, for backward compatibility 
	Public Overridable Function EvaluateFormula(ByVal formula As String) As String
		' The form used throughout this control, as in EvaluateFormula("""Name""").
		Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
	End Function
	''' <summary>
	''' Empty hook that PreRender calls inside its transaction, before any reload.
	''' </summary>
	Public Overridable Sub RegisterPostback()
	
	End Sub

	''' <summary>
	''' Saves this row and its child tables. SaveData reloads the record, validates, copies UI
	''' values into the record, saves it if anything changed, and then saves each child table.
	''' </summary>
	Public Overridable Sub SaveData()
		' 1. Load the existing record from the database.
Me.LoadData()
	
        ' 2. Validate the data.  We need to add this call. 
        Me.Validate()
		' 3. Set the values in the record with data from UI controls.
		Me.GetUIData()

		' 4. Check if values have been changed and if Update is required.
		If Me.DataSource.IsAnyValueChanged Then
			' If values have been changed, we call the Save() method. 
Me.DataSource.Save()

			' Mark the parent table control to be refreshed.
    		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
    		' The parent table is marked for a refresh only when a save happened. This row's own
    		' flags below are set in every case.
    		CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
		
		End If

		' 5. Reset internal variables so that later on UI controls are bound up with the data.
		Me.DataChanged=True

		' With ResetData set, the next PreRender reloads this row from the database.
		Me.ResetData=True
		' Save any child records tables.
				
		Dim ctlEducationTableControl As EducationTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControl"), EducationTableControl)
        ' Child tables are saved after this row, whether or not the row itself changed.
        ctlEducationTableControl.SaveData()
				
		Dim ctlEmploymentHistoryTableControl As EmploymentHistoryTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
        ' Each child table is found by its ID, cast to its table type, and asked to save its own
        ' rows.
        ctlEmploymentHistoryTableControl.SaveData()
			End Sub
	

	
	''' <summary>
	''' Copies each editable field from the UI into DataSource. Every Get method below is empty
	''' here, so nothing changes unless a subclass overrides one.
	''' </summary>
	Public Overridable Sub GetUIData()
		Me.GetAddress()
		Me.GetAvaliableToStart()
		Me.GetCity()
		Me.GetEmailAddress()
		Me.GetFirstName()
		Me.GetHomePhone()
		Me.GetJobOpeningID()
		Me.GetSSN()
		Me.GetState()
		Me.GetWorkPhone()
		Me.GetZIP()
	End Sub 'GetUIData
	
    ''' <summary>
    ''' Empty hook for copying the Address control's value into the record.
    ''' </summary>
    Public Overridable Sub GetAddress()
		
    End Sub 'GetAddress
	Public Overridable Sub GetAvaliableToStart()
		
    End Sub 'GetAvaliableToStart
	Public Overridable Sub GetCity()
		
    End Sub 'GetCity
	Public Overridable Sub GetEmailAddress()
		
    End Sub 'GetEmailAddress
	Public Overridable Sub GetFirstName()
		
    End Sub 'GetFirstName
	Public Overridable Sub GetHomePhone()
		
    End Sub 'GetHomePhone
	Public Overridable Sub GetJobOpeningID()
		
    End Sub 'GetJobOpeningID
	Public Overridable Sub GetSSN()
		
    End Sub 'GetSSN
	Public Overridable Sub GetState()
		
    End Sub 'GetState
	Public Overridable Sub GetWorkPhone()
		
    End Sub 'GetWorkPhone
	Public Overridable Sub GetZIP()
		
    End Sub 'GetZIP
	''' <summary>
	''' Returns Nothing, so this row adds no filter conditions.
	''' </summary>
	Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
		
		Dim hasFiltersApplicationsTableControl As Boolean = False
		Dim hasFiltersEducationTableControl As Boolean = False
		Dim hasFiltersEmploymentHistoryTableControl As Boolean = False
		Return Nothing
	End Function
	 
	''' <summary>
	''' Empty hook that SaveData calls before GetUIData. An override that throws stops the save,
	''' because the rest of SaveData does not run.
	''' </summary>
	Public Overridable Sub Validate() 
			End Sub

	''' <summary>
	''' Deletes the stored record behind this row and marks the parent table to reload and rebind.
	''' </summary>
	Public Overridable Sub Delete()
        ' A row never saved has no stored record to delete, so the method does nothing.
        If Me.IsNewRecord Then
            Return
        End If
		
        ' Rebuilds the key from the XML string that DataBind wrote into RecordUniqueId.
        Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

		ApplicationsTable.DeleteRecord(pkValue)
		
    	    ' Setting DataChanged and ResetData on the parent table makes its next render reload
    	    ' the rows, so the deleted row no longer appears.
    	    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
    	    CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
		
	
	End Sub


	''' <summary>
	''' Rebinds the row just before rendering, but only if no error has been flagged and the page is
	''' refreshing or this row's DataChanged or ResetData flag is set.
	''' </summary>
	Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
	 
        Try
            ' StartTransaction and EndTransaction are paired by the Finally block, so the
            ' transaction ends even when the reload throws.
            DbUtils.StartTransaction
            Me.RegisterPostback()
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data from database.
							Me.LoadData()
							Me.DataBind()
            End If
        Catch ex As Exception
            ' Errors are shown to the user as a JavaScript alert instead of being thrown, so the
            ' page still renders.
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
	End Sub

	''' <summary>
	''' Only calls the base method, left overridable as a place for subclasses to add row-specific
	''' session state.
	''' </summary>
	Protected Overrides Sub SaveControlsToSession()
		MyBase.SaveControlsToSession()
	End Sub

	''' <summary>
	''' DataBind calls this to drop values that were saved to the session.
	''' </summary>
	Protected Overrides Sub ClearControlsFromSession()
		MyBase.ClearControlsFromSession()
	End Sub

	''' <summary>
	''' Restores IsNewRecord and CheckSum from the strings SaveViewState stored. A missing or blank
	''' value leaves the current value as it is.
	''' </summary>
	Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
        If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
            ' Boolean.Parse accepts the "True" and "False" strings written by Boolean.ToString in
            ' SaveViewState.
            Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
		If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
			Me.CheckSum = myCheckSum
		End If
    End Sub
		
    ''' <summary>
    ''' The two values are written into ViewState before the base method runs, so they are part of
    ''' the state it returns.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object

        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
		Return MyBase.SaveViewState()

    End Function
	
	''' <summary>
	''' Empty hooks that DataBind calls last for the row buttons. A subclass can override them to
	''' show, hide or set up a button.
	''' </summary>
	Public Overridable Sub SetDeleteRowButton()
	
	End Sub

	Public Overridable Sub SetEditRowButton()
	
	End Sub

	Public Overridable Sub SetExpandRowButton()
	
	End Sub

	''' <summary>
	''' Handles a confirmed delete. The Delete call and the commit share one transaction, and any
	''' exception rolls back both.
	''' </summary>
	Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		
        Try
            DbUtils.StartTransaction
			
            ' A page refresh resends the earlier postback, so the delete is skipped to avoid
            ' running it twice.
            If Not Me.Page.IsPageRefresh Then
            
                Me.Delete()
				
				
            End If
            Me.Page.CommitTransaction(sender)
        Catch ex As Exception
            Me.Page.RollBackTransaction(sender)
            ' Setting ErrorOnPage keeps PreRender from reloading the row after a failed delete.
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            DbUtils.EndTransaction
        End Try
	End Sub
	Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		
	
        ' The {ApplicationsTableControlRow:PK} token is replaced by this row's primary key when
        ' ModifyRedirectUrl runs.
        Dim url As String = "../Applications/Edit-Applications.aspx?Applications={ApplicationsTableControlRow:PK}"
		If Me.Page.Request("RedirectStyle") <> "" Then
            ' Passes the current RedirectStyle query value on to the edit page.
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        Dim bShouldRedirect As Boolean = True
        Dim redirectArgument As String = ""
	
		Try
    		DbUtils.StartTransaction
					' The row expands its own tokens first, encrypted because of the True
					' argument. The page then expands any that remain.
					url = Me.ModifyRedirectUrl(url, "", True)
					url = Me.Page.ModifyRedirectUrl(url, "", True)
		Catch ex As Exception
            ' An error occurred, rollback the transaction and report the error.
            Me.Page.RollBackTransaction(sender)
            bShouldRedirect = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try
		
		' The redirect happens outside the Try, so the abort Response.Redirect raises is not
		' caught as an error.
		If bShouldRedirect Then
			' Asks the page to save control values to the session before leaving.
			Me.Page.ShouldSaveControlsToSession = True
			Me.Page.Response.Redirect(url)
		End If
	End Sub

	''' <summary>
	''' Opens or closes this row's alternate detail row and refreshes the expand icon on every row
	''' in the parent table.
	''' </summary>
	Public Overridable Sub ExpandRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
		
	Try
		Dim ctlAltRow As Control 
		Dim parentControl As ApplicationsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl)		
		Dim allRows() As ApplicationsTableControlRow = parentControl.GetRecordControls()
		
		For Each rec As ApplicationsTableControlRow In allRows
			' Each row is searched for its own alternate row by ID.
			ctlAltRow = BaseClasses.Utils.MiscUtils.FindControlRecursively(rec, "ApplicationsTableControlAltRow")
			If (not ctlAltRow Is Nothing) Then 
				' Only the row whose button raised the click has its visibility toggled. All other
				' rows keep their state.
				If sender Is rec.ExpandRowButton Then
					ctlAltRow.Visible = Not ctlAltRow.Visible 'toggle visibility
				End If
				'if alt row expanded, show "collapse" icon
				If ctlAltRow.Visible Then
					' Every row gets the icon that matches its current state. An expanded row
					' shows the collapse image set, including hover swaps.
					rec.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
  					rec.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
					rec.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
				' if alt row collapsed, show "expand" icon
				Else
					' A collapsed row shows the expand image set, with its own mouseover and
					' mouseout images.
					rec.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
					rec.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
					rec.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
				End If
			Else
				'redirect if no alt row to expand
				Me.Page.Response.Redirect("../Shared/ConfigureCollapseExpandRowBtn.aspx")
			End If
		Next
	Catch ex As Exception
        Me.Page.ErrorOnPage = True

        Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    Finally
	
	End Try
	End Sub

	''' <summary>
	''' Opens the job opening linked to this applicant. The flow matches EditRowButton_Click, but
	''' the URL token resolves to the JobOpeningsApplications foreign key.
	''' </summary>
	Public Overridable Sub JobOpeningID_Click(ByVal sender As Object, ByVal args As EventArgs)
		
	
        ' The FK token refers to the named foreign-key relation and is filled in from this row's
        ' record.
        Dim url As String = "../JobOpenings/Show-JobOpenings.aspx?JobOpenings={ApplicationsTableControlRow:FK:JobOpeningsApplications}"
		If Me.Page.Request("RedirectStyle") <> "" Then
            url &= "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
        End If
        Dim bShouldRedirect As Boolean = True
        Dim redirectArgument As String = ""
	
		Try
    		DbUtils.StartTransaction
					' Token expansion runs inside a transaction. A failure rolls it back, cancels
					' the redirect and shows an alert.
					url = Me.ModifyRedirectUrl(url, "", True)
					url = Me.Page.ModifyRedirectUrl(url, "", True)
		Catch ex As Exception
            ' An error occurred, rollback the transaction and report the error.
            Me.Page.RollBackTransaction(sender)
            bShouldRedirect = False
            Me.Page.ErrorOnPage = True

            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
		Finally
			DbUtils.EndTransaction
		End Try
		
		If bShouldRedirect Then
			Me.Page.ShouldSaveControlsToSession = True
			Me.Page.Response.Redirect(url)
		End If
	End Sub


#End Region

#Region "Properties; Do not modify the following code"

	''' <summary>
	''' Each row instance starts with its own empty Hashtable, and the setter may replace it.
	''' </summary>
	Private _PreviousUIData As New Hashtable

	Public Overridable Property PreviousUIData() As Hashtable
		Get
			Return Me._PreviousUIData
		End Get
		Set(ByVal value As Hashtable)
			Me._PreviousUIData = value
		End Set
	End Property
	
        	' RecordUniqueId
	Public Property RecordUniqueId() As String
		Get
			' Kept in ViewState, so the key survives postbacks and LoadData can fetch the same
			' record again.
			Return CType(ViewState("BaseApplicationsTableControlRow_Rec"), String)
		End Get
		Set(ByVal value As String)
			ViewState("BaseApplicationsTableControlRow_Rec") = value
		End Set
	End Property
	
        	' DataSource
	Public Shadows Property DataSource() As ApplicationsRecord
		Get
			' Shadows the base property and casts the stored record to ApplicationsRecord, so
			' callers get the typed columns.
			Return CType(Me._DataSource, ApplicationsRecord)
		End Get
		Set(ByVal value As ApplicationsRecord)
			Me._DataSource = value
		End Set
	End Property
	
		
		' This variable holds value of the current record's checksum
	Private _checkSum As String
    ''' <summary>
    ''' Kept across postbacks by SaveViewState and LoadViewState.
    ''' </summary>
    Public Overridable Property CheckSum() As String
        Get
			Return Me._checkSum
        End Get
        Set(ByVal value As String)
			Me._checkSum = value
        End Set
    End Property
	
        	''' <summary>
        	''' The paging values are plain fields, not saved to ViewState. They reset to 0 or False
        	''' on each request unless set again.
        	''' </summary>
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
        	''' <summary>
        	''' Each access searches the control tree by ID again. CType fails if a control with
        	''' this ID has another type.
        	''' </summary>
        	Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	''' <summary>
        	''' The tab container comes from the AjaxControlToolkit. SetApplicationsTabContainer
        	''' looks it up by the same ID rather than through this property.
        	''' </summary>
        	Public ReadOnly Property ApplicationsTabContainer() As AjaxControlToolkit.TabContainer
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTabContainer"), AjaxControlToolkit.TabContainer)
		End Get
	End Property
	
        	Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property City() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
		End Get
	End Property
	
        	Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
		End Get
	End Property
	
        	''' <summary>
        	''' DataBind and SetEducationTableControl use this to bind the nested education table.
        	''' </summary>
        	Public ReadOnly Property EducationTableControl() As JobApplicationSystem.UI.Controls.Group_By_Applications_Table.EducationTableControl
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EducationTableControl"), JobApplicationSystem.UI.Controls.Group_By_Applications_Table.EducationTableControl)
		End Get
	End Property
	
        	Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	''' <summary>
        	''' Typed access to the nested employment-history table.
        	''' </summary>
        	Public ReadOnly Property EmploymentHistoryTableControl() As JobApplicationSystem.UI.Controls.Group_By_Applications_Table.EmploymentHistoryTableControl
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmploymentHistoryTableControl"), JobApplicationSystem.UI.Controls.Group_By_Applications_Table.EmploymentHistoryTableControl)
		End Get
	End Property
	
        	''' <summary>
        	''' ExpandRowButton_Click uses this property on each row to compare the sender and to
        	''' set that row's icon.
        	''' </summary>
        	Public ReadOnly Property ExpandRowButton() As System.Web.UI.WebControls.ImageButton
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ExpandRowButton"), System.Web.UI.WebControls.ImageButton)
		End Get
	End Property
	
        	Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property GoogleMap() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "GoogleMap"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	''' <summary>
        	''' The linked job-opening text is a LinkButton, so it can raise the Click that opens
        	''' the job opening.
        	''' </summary>
        	Public ReadOnly Property JobOpeningID() As System.Web.UI.WebControls.LinkButton
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), System.Web.UI.WebControls.LinkButton)
		End Get
	End Property
	
        	Public ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	''' <summary>
        	''' Shown only when the record has a photo, as SetPhoto decides.
        	''' </summary>
        	Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
		End Get
	End Property
	
        	Public ReadOnly Property SSN() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property State() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
			Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
        	Public ReadOnly Property ZIP() As System.Web.UI.WebControls.Literal 
		Get
			Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.Literal)
		End Get
	End Property
	
    ''' <summary>
    ''' The three-argument form hands the expansion to the page and passes this row as the source of
    ''' the row tokens.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    ''' <summary>
    ''' The four-argument form expands the tokens in this control and passes includeSession along.
    ''' </summary>
    Public Overrides Function ModifyRedirectUrl(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
        Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Fills the tokens in the URL from this row's record. A failed record lookup is ignored unless
    ''' the URL has a token to fill.
    ''' </summary>
    Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

		Dim rec As ApplicationsRecord = Nothing
		Try
			rec = Me.GetRecord
		Catch
		End Try
		' Only a URL containing "{" needs a record. For example, "../Shared/x.aspx" expands
		' without one, while a URL with a PK token throws the localized error.
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If
		
        Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function
	
    Public Overrides Function EvaluateExpressions(url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
		Dim rec As ApplicationsRecord = Nothing
		Try
			rec = Me.GetRecord
		Catch
		End Try
		If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
		End If
		
        ' With includeSession False, the five-argument overload is called with False. Otherwise
        ' the four-argument one is called.
        If includeSession Then
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        Else 
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
        End If
    End Function

	''' <summary>
	''' Returns the bound record if there is one. Otherwise it fetches the record named by
	''' RecordUniqueId, and with neither it throws a localized error.
	''' </summary>
	Public Overridable Function GetRecord() As ApplicationsRecord
        if (Not me.DataSource Is Nothing) then
		    Return CType(Me.DataSource,ApplicationsRecord)
	    End if

		If Me.RecordUniqueId IsNot Nothing Then
			Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
		End If
		Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
	End Function
	
    ' Strongly-typed accessor for the page.
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' Casts the page to BaseApplicationPage, so this control works only on pages of that
            ' type, and the resource, encryption and transaction helpers used above come from it.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property

#End Region


End Class
	
End Namespace
