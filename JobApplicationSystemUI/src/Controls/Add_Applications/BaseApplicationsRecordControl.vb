#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.IO

#End Region

  
Namespace Controls.Add_Applications

#Region "Section 1: Do not modify this section."

''' <summary>
''' The record control for adding one job application. It binds each column to its form control,
''' reads them back on save, and saves the education and employment history child tables with it.
''' </summary>
Public Class BaseApplicationsRecordControl
        Inherits BaseApplicationRecordControl
  

#Region "Section 2: Do not modify this section."

    ''' <summary>
    ''' Lets the data layer evaluate formulas through this control's EvaluateFormula.
    ''' </summary>
    Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

#End Region

#Region "Class level variables"

  Private _PreviousUIData As New Hashtable()

      Private _checkSum As String
      Private _TotalPages As Integer
      Private _PageIndex As Integer
      Private _PageSize As Integer
      Private _TotalRecords As Integer
      Private _DisplayLastPage As Boolean
#End Region

#Region "Page Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            AddHandler JobOpeningID.SelectedIndexChanged, AddressOf JobOpeningID_SelectedIndexChanged
            AddHandler State.SelectedIndexChanged, AddressOf State_SelectedIndexChanged
            AddHandler Address.TextChanged, AddressOf Address_TextChanged
            AddHandler AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
            AddHandler City.TextChanged, AddressOf City_TextChanged
            AddHandler EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
            AddHandler FirstName.TextChanged, AddressOf FirstName_TextChanged
            AddHandler HomePhone.TextChanged, AddressOf HomePhone_TextChanged
            AddHandler LastName.TextChanged, AddressOf LastName_TextChanged
            AddHandler SSN.TextChanged, AddressOf SSN_TextChanged
            AddHandler WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
            AddHandler ZIP.TextChanged, AddressOf ZIP_TextChanged
        End Sub

#End Region

    ''' <summary>
    ''' Loads the record by RecordUniqueId when one is held. Otherwise it loads by the Applications
    ''' query-string key. If neither is present it starts an empty ApplicationsRecord, which puts
    ''' the form in add mode.
    ''' </summary>
    Public Overridable Sub LoadData()
        ' Load the data from the database into the DataSource instance
              
        Dim hasPK As Boolean = False
        ' A blank or whitespace key counts as no key.
        If RecordUniqueId IsNot Nothing AndAlso Not (RecordUniqueId.Trim = "") Then
            hasPK = True
        End If

        If hasPK Then
            ' Load by PK
            
            DataSource = ApplicationsTable.GetRecord(RecordUniqueId, True)

        Else

            Dim wc As WhereClause = CreateWhereClause()
            ' A Nothing where clause means the URL names no application, so the form starts a new
            ' record rather than querying.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                ' Initialize an empty DataSource
                DataSource = New ApplicationsRecord()
                Return
            End If

            ' Load by a WhereClause 'GetRecords' will only return 2 values or less because we needed to check if there is more than one record
            
            Dim recList() As ApplicationsRecord = ApplicationsTable.GetRecords(wc, Nothing, 0, 2)
  
            ' When nothing matches, DataSource keeps whatever it already held and RunQuery is
            ' cleared on this where clause.
            If recList.Length = 0 Then
                wc.RunQuery = False
                Return
            End If
            DataSource = CType(BaseRecord.Copy(recList(0), False), ApplicationsRecord)
          End If

          
    End Sub

#Region "Control Methods"

    Public Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values
        ' from the database record.  To do this, it calls the DataBind for
        ' each of the columns being displayed by this control.

        MyBase.DataBind()

        ' ***********************************************************************************
        ' Initialize the UI controls
        ' DataBind does not initialize the delete button.
        ' ***********************************************************************************
        ClearControlsFromSession()

                    ' With no record, binding stops after the session is cleared. The field
                    ' controls and IsNewRecord keep their previous state.
                    If DataSource Is Nothing Then
                      Return
                    End If
          ' *****************************************************
          ' Calls the set methods for each column
          ' Only columns that are not marked as 'not visible in Edit Mode' are included here.
          ' *****************************************************
          SetAddress()
        SetAddressLabel()
        SetAvaliableToStart()
        SetAvaliableToStartLabel()
        SetCity()
        SetCityLabel()
        SetEmailAddress()
        SetEmailAddressLabel()
        SetFirstName()
        SetFirstNameLabel()
        SetHomePhone()
        SetHomePhoneLabel()
        SetJobOpeningID()
        SetJobOpeningIDLabel()
        SetLastName()
        SetLastNameLabel()
        SetPhotoLabel()
        SetSSN()
        SetSSNLabel()
        SetState()
        SetStateLabel()
        SetWorkPhone()
        SetWorkPhoneLabel()
        SetZIP()
        SetZIPLabel()

        ' Restore the state of the IsNewRecord property.
        ' IsNewRecord should be set before returning from this method
        IsNewRecord = True
        ' IsCreated marks a record that exists in the database. Storing its key in RecordUniqueId
        ' makes the next LoadData reload it by key instead of reading the query string again.
        If DataSource.IsCreated Then
            IsNewRecord = False

            If DataSource.GetID() IsNot Nothing Then
                RecordUniqueId = DataSource.GetID().ToXmlString()
            End If

        End If

        
          ' If this is the first time in this postback,
          ' Reset the Child controls
          ' When the currentState is false, reset is done to Child Record pages.
          Dim resetChildren As Boolean = False
          Dim ChildControl As EducationTableControl
          
          ' Precondition: the page holds an EducationTableControl with this ID. The search covers
          ' the whole page, not only this control.
          ChildControl = CType(FindControlRecursively(Page, "EducationTableControl"), EducationTableControl)
          
          ' resetChildren is always False here, so the child tables are reset only on a page
          ' refresh.
          If resetChildren OrElse Page.IsPageRefresh Then
            ChildControl.ResetControl()
          End If
          Page.SetControl("EducationTableControl")
          Dim ChildControl1 As EmploymentHistoryTableControl
          
          ' Precondition: the page holds an EmploymentHistoryTableControl with this ID.
          ChildControl1 = CType(FindControlRecursively(Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
          
          If resetChildren OrElse Page.IsPageRefresh Then
            ChildControl1.ResetControl()
          End If
          Page.SetControl("EmploymentHistoryTableControl")
        End Sub

         ''' <summary>
         ''' A set column is shown formatted. An unset one shows the column's formatted default, so
         ''' a new application starts from defaults rather than blank fields.
         ''' </summary>
         Public Overridable Sub SetAddress()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.AddressSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.Address)
            
            
            Address.Text = formattedValue
          Else
            
            Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler Address.TextChanged, AddressOf Address_TextChanged
            
        End Sub

                  Public Overridable Sub SetAvaliableToStart()
                  
            ' The client script formats dates as they are typed, using the culture's short date
            ' pattern. Single quotes are stripped because the pattern sits inside a single-quoted
            ' JavaScript string. Lower-casing turns "M/d/yyyy" into "m/d/yyyy".
            AvaliableToStart.Attributes.Add("onkeyup", "DateFormat(this, '', event, '" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.Replace("'", "").ToLower() & "')")
        
                
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.AvaliableToStartSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.AvaliableToStart)
            
            
            AvaliableToStart.Text = formattedValue
          Else
            
            AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler AvaliableToStart.TextChanged, AddressOf AvaliableToStart_TextChanged
            
        End Sub

         Public Overridable Sub SetCity()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.CitySpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.City)
            
            
            City.Text = formattedValue
          Else
            
            City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler City.TextChanged, AddressOf City_TextChanged
            
        End Sub

         Public Overridable Sub SetEmailAddress()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.EmailAddressSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.EmailAddress)
            
            
            EmailAddress.Text = formattedValue
          Else
            
            EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler EmailAddress.TextChanged, AddressOf EmailAddress_TextChanged
            
        End Sub

         Public Overridable Sub SetFirstName()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.FirstNameSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.FirstName)
            
            
            FirstName.Text = formattedValue
          Else
            
            FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler FirstName.TextChanged, AddressOf FirstName_TextChanged
            
        End Sub

         Public Overridable Sub SetHomePhone()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.HomePhoneSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.HomePhone)
            
            
            HomePhone.Text = formattedValue
          Else
            
            HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler HomePhone.TextChanged, AddressOf HomePhone_TextChanged
            
        End Sub

         ''' <summary>
         ''' For a saved application the stored opening is selected. A new application takes
         ''' JobOpeningID from the URL query string, so a link from an opening can preselect it.
         ''' </summary>
         Public Overridable Sub SetJobOpeningID()
          
          '*********************************************************************
          ' In Add And Search Mode Set the QuickSelector . 
          ' In Edit Mode set the dropdown list
          '*********************************************************************

          'By Default selected value will be blank 
          Dim selectedValue As String = Nothing

          'Use the value stored in the Quick Selector's hidden field to set the data
          If DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
            
            selectedValue = DataSource.JobOpeningID.ToString()
          Else
            
            ' Read the value from the query string
            selectedValue = EvaluateFormula("URL(""JobOpeningID"")")
          End If

          ' Show 'Please Select' if there is no phantom record and an item is not selected
          If (selectedValue Is Nothing OrElse selectedValue = "")
            ' "--PLEASE_SELECT--" is the placeholder value. The quick selector URL passes this
            ' same text as EmptyValue, so the two must stay identical.
            MiscUtils.ResetSelectedItem(JobOpeningID, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
          End If
            
          Dim wc as WhereClause
          Dim jcf As CompoundFilter

          ' Sets the maximum number of characters allowed when editing the Quick Selector.
           JobOpeningID.SetFieldMaxLength(50)
          
            Dim whereParams As IDictionary(Of String, Object) = new Dictionary(Of String, Object)()
            Dim evaluator As New FormulaEvaluator(Nothing)
          
          ' If there is a value in the hidden field or in the URL, set the data in the QuickSelector
          If Not selectedValue Is Nothing AndAlso Not selectedValue.Trim = "" AndAlso Not MiscUtils.SetSelectedValue(JobOpeningID, selectedValue) AndAlso 
              Not MiscUtils.SetSelectedDisplayText(JobOpeningID, selectedValue) Then
              
            ' Create a filter to get the value from the database

            
            jcf = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
          wc = New WhereClause()
          
          jcf.AddFilter(New ColumnValueFilter(BaseJobOpeningsTable.ID0, selectedValue, BaseFilter.ComparisonOperator.EqualsTo, False))
          wc.AddFilter(jcf, CompoundFilter.CompoundingOperators.And_Operator)

          ' Get the lookup record from the database and format the data
          
          Try
            
            ' Only the first row of the first page is requested, since the ID identifies at most
            ' one opening.
            Dim foreignRecArray() As JobOpeningsRecord = BaseJobOpeningsTable.GetRecords(wc, New OrderBy(False, False), 0, 1)
            
            Dim AutoPK As IDictionary(Of String, Object) = new Dictionary(Of String, Object)()
            
            If foreignRecArray IsNot Nothing AndAlso foreignRecArray.Length = 1 Then
            Dim foreignRec As JobOpeningsRecord = foreignRecArray(0)	
            
            Dim fieldValue As String = Nothing
            Dim foreignCaptionValue As String = Nothing
            If foreignRec.ID0Specified Then
              
                    fieldValue = foreignRec.ID0.ToString()
              
                  Dim isExpandable As Boolean = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseApplicationsTable.JobOpeningID)
                  
                    If (isExpandable AndAlso BaseApplicationsTable.JobOpeningID.IsApplyDisplayAs) Then

                        ' If DisplayAs is defined, use it
                        foreignCaptionValue = BaseApplicationsTable.GetDFKA(CType(foreignRec, BaseClasses.Data.BaseRecord), BaseApplicationsTable.JobOpeningID)
                        End If

                        ' If the key is not an expandable non-composite foreign key, or no
                        ' DisplayAs caption came back, the caption falls back to the formatted
                        ' opening ID.
                        If Not isExpandable Or String.IsNullOrEmpty(foreignCaptionValue) Then
            
                    foreignCaptionValue = foreignRec.Format(BaseJobOpeningsTable.ID0)
                         End If

                         ' As a last resort the raw ID is shown, so the selected item never has a
                         ' blank caption.
                         If foreignCaptionValue Is Nothing OrElse foreignCaptionValue.Trim() = "" Then
                            foreignCaptionValue = fieldValue
                        End If

            ' Reset the selected item in the control to the current value
            MiscUtils.ResetSelectedItem(JobOpeningID, New ListItem(foreignCaptionValue, fieldValue))
            
            End If
  
            End If
          Catch
          End Try
          End If
          
          ' The URL is expanded twice, first with this record control's values and then with the
          ' page's values.
          Dim redirectUrl As String = ModifyRedirectUrl("../JobOpenings/JobOpenings-QuickSelector.aspx","",True)

          redirectUrl = Page.ModifyRedirectUrl(redirectUrl,"",True) 
          
          ' Attach a handler to the href for the quick selector so the quick selector popup will show.
          
          redirectUrl = redirectUrl & "?Target=" & JobOpeningID.ClientID & "&DFKA=" & Page.Encrypt("ID", True) & "&IndexField=" & Page.Encrypt("ID", True) & "&EmptyValue=" & Page.Encrypt("--PLEASE_SELECT--", True) & "&EmptyDisplayText=" & Page.Encrypt(Page.GetResourceValue("Txt:PleaseSelect"), True) & "&Mode=" & Page.Encrypt("FieldValueSingleSelection", True) & "&RedirectStyle=" & Page.Encrypt("Popup", True) 
          ' Clicking the selector opens the quick selector popup instead of posting back, because
          ' the handler returns false. AutoPostBack is passed as the JavaScript literal true or
          ' false.
          JobOpeningID.Attributes("onClick") = "initializePopupPage(this, '" & redirectUrl & "', " & Convert.ToString(JobOpeningID.AutoPostBack).ToLower() & ", event); return false;"
          
                
            
        End Sub

         Public Overridable Sub SetLastName()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.LastNameSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.LastName)
            
            
            LastName.Text = formattedValue
          Else
            
            LastName.Text = ApplicationsTable.LastName.Format(ApplicationsTable.LastName.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler LastName.TextChanged, AddressOf LastName_TextChanged
            
        End Sub

         Public Overridable Sub SetSSN()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.SSNSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.SSN)
            
            
            SSN.Text = formattedValue
          Else
            
            SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler SSN.TextChanged, AddressOf SSN_TextChanged
            
        End Sub

        
         ''' <summary>
         ''' A set State value is selected. A saved record with no State selects nothing beyond the
         ''' placeholder, and a new record starts from the column default.
         ''' </summary>
         Public Overridable Sub SetState()
          Dim selectedValue As String = Nothing

          'Set the value based on Query String, HTTP POST or Send Mail
          If DataSource IsNot Nothing AndAlso DataSource.StateSpecified Then
                
                selectedValue = DataSource.State.ToString()
          ElseIf DataSource IsNot Nothing AndAlso DataSource.IsCreated Then
                ' Value is set from the database
                selectedValue = Nothing
          Else
                selectedValue = ApplicationsTable.State.DefaultValue
                
          End If
              
          PopulateStateDropDownList(selectedValue, 100)
        End Sub
        
         Public Overridable Sub SetWorkPhone()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.WorkPhoneSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.WorkPhone)
            
            
            WorkPhone.Text = formattedValue
          Else
            
            WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler WorkPhone.TextChanged, AddressOf WorkPhone_TextChanged
            
        End Sub

         Public Overridable Sub SetZIP()
                  
          ' Set the Column Value into the user interface control.

          'If the Column Value is not null, Format the data and set into the control
          If DataSource IsNot Nothing AndAlso DataSource.ZIPSpecified Then
            Dim formattedValue As String = DataSource.Format(ApplicationsTable.ZIP)
            
            
            ZIP.Text = formattedValue
          Else
            
            ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue)
            
          End If

          ' Add any DHTML behavior functions
          
          AddHandler ZIP.TextChanged, AddressOf ZIP_TextChanged
            
        End Sub

                      Public Overridable Sub SetAddressLabel()
                  
          ' Set the properties for display field if the control Address is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetAvaliableToStartLabel()
                  
          ' Set the properties for display field if the control AvaliableToStart is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetCityLabel()
                  
          ' Set the properties for display field if the control City is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetEmailAddressLabel()
                  
          ' Set the properties for display field if the control EmailAddress is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetFirstNameLabel()
                  
          ' Set the properties for display field if the control FirstName is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetHomePhoneLabel()
                  
          ' Set the properties for display field if the control HomePhone is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetJobOpeningIDLabel()
                  
        End Sub

        Public Overridable Sub SetLastNameLabel()
                  
          ' Set the properties for display field if the control LastName is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetPhotoLabel()
                  
          ' Set the properties for display field if the control Photo is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        ''' <summary>
        ''' The label formula is a quoted literal, so it evaluates to that text unchanged.
        ''' </summary>
        Public Overridable Sub SetSSNLabel()
                  
          ' Set the properties for display field if the control SSN is of type BaseClasses.Web.UI.WebControls.DisplayField
SSNLabel.Text = EvaluateFormula("""Social Security""")
        End Sub

        Public Overridable Sub SetStateLabel()
                  
          ' Set the properties for display field if the control State is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetWorkPhoneLabel()
                  
          ' Set the properties for display field if the control WorkPhone is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

        Public Overridable Sub SetZIPLabel()
                  
          ' Set the properties for display field if the control ZIP is of type BaseClasses.Web.UI.WebControls.DisplayField

        End Sub

    ''' <summary>
    ''' Called on the child tables when the page is refreshed.
    ''' </summary>
    Public Overridable Sub ResetControl()
        ' *****************************************************
            ' Add ResetControl method to forget what happended in the past(current state).
        ' *****************************************************
        End sub

#End Region

#Region "Helper Functions"

      ' Section 5: Do not change the following line (specifying the class instance)

      ''' <summary>
      ''' The Evaluate method handles formula columns and is reponsible for setting
      ''' the value of the formula column based on the formula definition.
      ''' </summary>
      Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
          ' Section 4: You can modify the body of the Evaluate function below by adding formulas for each formula column.

          
          If e Is Nothing Then
              e = New FormulaEvaluator(Nothing)
          End If

          ' Variables are cleared first so that a reused evaluator carries nothing over from an
          ' earlier call.
          e.Variables.Clear()
          If variables IsNot Nothing Then
              For Each pair As KeyValuePair(Of String, Object) In variables
                  e.Variables.Add(pair.Key, pair.Value)
              Next
          End If

          If dataSourceForEvaluate Is Nothing Then
              e.DataSource = DataSource
          Else
              e.DataSource = dataSourceForEvaluate
          End If

          e.CallingControl = Me

          Dim tempResult As Object = e.Evaluate(formula)

          If tempResult Is Nothing Then
              Return ""
        End If

          If Not String.IsNullOrEmpty(format) Then
            ' The format is applied only when the formula has no Format( call of its own, so the
            ' value is not formatted twice.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return BaseFormulaUtilsGEN.Format(tempResult, format)
            End If
        End If

        Return tempResult.ToString()

        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function


    ''' <summary>
    ''' The Evaluate method handles formula columns and is reponsible for setting
    ''' the value of the formula column based on the formula definition.
    ''' </summary>

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function


#End Region

#Region "Methods to add DHTML behavior"

    
    ''' <summary>
    ''' This function enables all the DHTML behavior for the record control. 
    ''' To enable the DHTML behavior of the inner child or foreign key record
    ''' control, call the same function in the code of the appropriate record 
    ''' control.
    ''' </summary>
    ''' <remarks>In your override of this function in the derived class, you
    ''' must call the same function in the base class
    ''' </remarks>
    Public Overridable Sub RegisterPostback()
      
    End Sub

#End Region

#Region "Methods to Save Data"

      ''' <summary>
      ''' The Save method persists the data in this control to the database by doing
      ''' the required insert, update or delete operation.  
      ''' </summary>
      Public Overridable Sub SaveData()
          ' This function is reponsible for persisting the data from the user interface
          ' to the database.

          ' *******************************************************************
          ' Lets get the latest copy of the data in the database.  This is done
          ' in order to merge the changes in the database and the changes in the
          ' user interface.
          ' *******************************************************************
          
          LoadData()

          ' Call the Validate function of all the UI controls.
          Validate()

      ' Read the data from the UI controls.
       GetUIData()

      ' If any of the values changed, then persist them
        If DataSource.IsAnyValueChanged Then
      ' If the record already exists in the database, then do an update otherwise an add.
            DataSource.Save()
        End If

        ' These flags make PreRender reload and rebind, so the form shows the saved state.
        DataChanged = True
        ResetData = True
        Dim Child1 As EducationTableControl
        Child1 = CType(FindControlRecursively(Page, "EducationTableControl"), EducationTableControl)
        ' The child tables are saved after the parent record, even when no parent value changed.
        Child1.SaveData()
        Dim Child2 As EmploymentHistoryTableControl
        Child2 = CType(FindControlRecursively(Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
        Child2.SaveData()


      End Sub

        ''' <summary>
        ''' This method reads data from the user interface controls.
        ''' This method is called by the SaveData function before saving the record.
        ''' </summary>
        Public Overridable Sub GetUIData()

            ' The GetUIData function needs to call the GetUIData function of all the columns.
            GetAddress()
            GetAvaliableToStart()
            GetCity()
            GetEmailAddress()
            GetFirstName()
            GetHomePhone()
            GetJobOpeningID()
            GetLastName()
            GetPhoto()
            GetSSN()
            GetState()
            GetWorkPhone()
            GetZIP()
          
            End Sub

    Public Overridable Sub GetAddress()
          
      
          DataSource.Parse(Address.Text, ApplicationsTable.Address)
            
        End Sub

        Public Overridable Sub GetAvaliableToStart()
          
      
          DataSource.Parse(AvaliableToStart.Text, ApplicationsTable.AvaliableToStart)
            
        End Sub

        Public Overridable Sub GetCity()
          
      
          DataSource.Parse(City.Text, ApplicationsTable.City)
            
        End Sub

        Public Overridable Sub GetEmailAddress()
          
      
          DataSource.Parse(EmailAddress.Text, ApplicationsTable.EmailAddress)
            
        End Sub

        Public Overridable Sub GetFirstName()
          
      
          DataSource.Parse(FirstName.Text, ApplicationsTable.FirstName)
            
        End Sub

        Public Overridable Sub GetHomePhone()
          
      
          DataSource.Parse(HomePhone.Text, ApplicationsTable.HomePhone)
            
        End Sub

        Public Overridable Sub GetJobOpeningID()
    
           
              DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(JobOpeningID), ApplicationsTable.JobOpeningID)
        
        End Sub

        Public Overridable Sub GetLastName()
          
      
          DataSource.Parse(LastName.Text, ApplicationsTable.LastName)
            
        End Sub

        ''' <summary>
        ''' The stored photo changes only when a named, non-empty file is posted. Saving without
        ''' choosing a file keeps the existing photo.
        ''' </summary>
        Public Overridable Sub GetPhoto()
          
          ' Read the file object from the fileupload control
          If Not Me.Photo.PostedFile Is Nothing Then
          ' Check if File was uploaded
          If Me.Photo.PostedFile.FileName.Length > 0 AndAlso Me.Photo.PostedFile.ContentLength > 0 Then       
          DataSource.Parse(MiscUtils.GetFileContent(Me.Photo.PostedFile), ApplicationsTable.Photo)         
          End If
          End If
          
        End Sub

        Public Overridable Sub GetSSN()
          
      
          DataSource.Parse(SSN.Text, ApplicationsTable.SSN)
            
        End Sub

        Public Overridable Sub GetState()
          
              
              DataSource.Parse(MiscUtils.GetValueSelectedPageRequest(State), ApplicationsTable.State)
            
        End Sub
        
        Public Overridable Sub GetWorkPhone()
          
      
          DataSource.Parse(WorkPhone.Text, ApplicationsTable.WorkPhone)
            
        End Sub

        Public Overridable Sub GetZIP()
          
      
          DataSource.Parse(ZIP.Text, ApplicationsTable.ZIP)
            
        End Sub

    ''' <summary>
    ''' Reads the application key from the encrypted Applications query-string value. It returns
    ''' Nothing when the value is missing or decrypts to blank.
    ''' </summary>
    Public Overridable Function CreateWhereClause() As WhereClause
        ' Section 3: all controls unless excluded from searching
        ' have been wired up automatically

        Dim joinedQueryString As Boolean = False
        Dim joinedSearchText As Boolean = False
        Dim joinedSearchControl As Boolean = False

        ' This line clears the join flag. If you want only one join to be added in the where clause
				' you must comment out this line of code.
        ApplicationsTable.Instance.InnerFilter = Nothing

        Dim wc As New WhereClause()
      

        ' Create a where clause to filter based on the query string
        
        Dim queryString As String
        
        queryString = Me.Page.Request.QueryString("Applications")
      
        If queryString Is Nothing OrElse queryString.Trim = "" Then
          Return Nothing
        End If

          queryString = Page.Decrypt(queryString)

          If queryString Is Nothing OrElse queryString.Trim = "" Then
            Return Nothing
          End If
          
        ' The decrypted key is kept in session under this fixed name for other pages of the add
        ' flow.
        HttpContext.Current.Session("QueryString in Add-Applications") = queryString        
        
        ' The key may be an XML key value or a bare ID, and both end in an equality filter on ID0.
        If BaseClasses.Data.KeyValue.IsXmlKey(queryString) Then
            ' Is an Xml Key
            
        Dim key As KeyValue = KeyValue.XmlToKey(queryString)
          wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, key.GetColumnValueString(ApplicationsTable.ID0))
            
        Else
            ' Is not an Xml Key
           wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, queryString)
      End If
          
        Return wc
      End Function

    
    ''' <summary>
    ''' This function is called to create a WHERE clause for records displayed by this record control. This include
    ''' 1) seach based on the context record for the inner child or 2) any search performed by the user.
    ''' </summary>
    ''' <returns>a where clause to be used for displaying data related to this record control.</returns>
    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    ApplicationsTable.Instance.InnerFilter = Nothing
    Dim wc As New WhereClause()
    Dim jcf As CompoundFilter
      Dim appPath As String
      'Clear the join flags. Remove value false below to apply join with tables so only their data will be searched
    Dim queryStringFlag As Boolean = False
    Dim searchTextFlag As Boolean = False
    Dim searchControlFlag As Boolean = False

      appPath = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
      

      Return wc
  End Function

    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) as Boolean
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, AutoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

      ''' <summary>
      ''' Builds one suggestion line around prefixText inside resultItem, sized to columnLength. The
      ''' search mode picks where matches count, and the display mode picks which part of the text
      ''' is shown.
      ''' </summary>
      Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) as Boolean
         'This function extracts the proper substring which contains the search string. For a column. This formatted substring will be added to the list
      Dim halfColumnLength as Integer
        Dim searchPatternFound as Boolean 'Flag to indicate whether a proper match is found based on the search criteria

        ' If the StripHTML property is true, remove the HTML tags from PrefixText and resultItem
        If stripHTML Then
            prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
      
        Dim startPosition as Integer
        ' startPosition is the culture-aware, case-insensitive index of prefixText in resultItem,
        ' or -1 when it does not occur. Both strings are upper-cased with the current thread
        ' culture, so the match follows that culture's casing rules.
        startPosition = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

        Dim endPosition as integer
        Dim formattedSearchResult as String = ""
        Dim searchPatternFoundAtStartOfWord As Boolean = False     
        searchPatternFound = False	

    ' First find the match in the field
    
  If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") and startPosition <> 0 Then
    ' Create a regular expression pattern with the word seperators and prefetText passed and find the first index for the pattern
    ' Iteration1: If the word seperator is found then the search String has to come next. If found set the startPosition to first character after the wordSeperator
    ' Iteration2: If word seperator is not there then search if the Search string occurs at begning of a word.Set the startPosition to the beginning of the word
    ' I teration3: If search string is not found at the begning of word then (Iteration 2 is applied. This behaviour is applied for the extended scenario)
    ' Iteration1.
    Dim exprToFindFirstPossibleWordSeperator As New Regex(AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
    ' Iteration2:
    If exprToFindFirstPossibleWordSeperator.IsMatch(resultItem) Then
      ' AutoTypeAheadWordSeparators is regular-expression text placed directly in front of
      ' prefixText, so the match index is the separator's position. It is not the prefix's
      ' position. For example, with separator "\s" and "Senior Developer", searching "dev" gives
      ' 6, the space, instead of 7.
      startPosition = exprToFindFirstPossibleWordSeperator.Match(resultItem).Index
      searchPatternFoundAtStartOfWord  = True
    End If
    If startPosition >= 0 AndAlso Not resultItem(startPosition).ToString() = " "  Then
            'Iteration3:
            Dim exprToFindBeginingOfWordForWholeWordMatches As New Regex("\S*" & AutoTypeAheadWordSeparators & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
            If exprToFindBeginingOfWordForWholeWordMatches.IsMatch(resultItem) Then
                startPosition = exprToFindBeginingOfWordForWholeWordMatches.Match(resultItem).Index
                searchPatternFoundAtStartOfWord = True
            End If
        End If
    End If
    
    ' The text is formatted only when the match is at index 0, was found at a word start, or the
    ' search mode is anywhereinstring. Otherwise resultList is left unchanged and the function
    ' returns False.
    If startPosition = 0 or searchPatternFoundAtStartOfWord or StringUtils.InvariantLCase(AutoTypeAheadSearch).Equals("anywhereinstring") Then
      ' If AutoTypeAheadDisplayFoundText is 'AtBeginningOfMatchedString' then start formatting from the serach string found and display till the column length permits
      If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
      ' Create a regular expression pattern with the word seperators and prefetText passed and find the first index for the pattern
            ' If searchPatternFoundAtStartWord flag is true since search attern is found after whitespace all fields that start with a word that contain the search pattern
      ' If AutoTypeAheadDisplayFoundText is "AnwhereInString" then find the pattern if exists from start of the word,or from search string
      Dim exprToFindStartOfWord As New Regex("\S*" & Regex.Escape(prefixText), RegexOptions.IgnoreCase)
      ' Handling the WholeWord AutoType Search based on Autotype Search Property of Column
      ' If searchPatternFoundAtStartOfWord flag is true since search attern is found after whitespace all fields that start with a word that contain the search pattern
      If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso exprToFindStartOfWord.IsMatch(resultItem) Then
        startPosition = exprToFindStartOfWord.Match(resultItem).Index
        searchPatternFoundAtStartOfWord = True
            End If
      
        ' This can happen in only one case:
        ' 1) Search Text is at the end of the column
        ' 2) AutoTypeWholeWord Search is On and the AutoType Search is AtBeginningOfMatchedString
        ' StartIndex is set to search for string after space, since search must start from begining of word
        ' Hence StartIndex can result in a value lesser than the length of the string(equaling the length of the string) with one Whitespace

            If Len(resultItem) - startPosition <= columnLength Then
        If startPosition = 0 Then
          formattedSearchResult = resultItem
        Else
          formattedSearchResult  = resultItem.Substring(startPosition)
        End If
      Else
        ' GetSubstringWithWholeWords currently returns a substring with whole words as long as it does not exceed the length of column.
        ' Otherwise it does a hard break. If we need an option to search for the whole words to fit in the column even if it means we have
        ' to display a string of lesser length. Second parameter can be used
        formattedSearchResult  = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition, startPosition+ columnLength, StringUtils.Direction.Forward)
      End If

      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
        ' Formatting   AutoTypeAheadDisplayFoundText   OtherString SearchString

      ' Divide column length by 2
      halfColumnLength = CInt(columnLength / 2)

      If Len(resultItem) <= columnLength Then
        ' The first half of the column will get the first half of the column length and the other half will get the second half of the column length
                ' What if the searchstring is in the beginning.
        formattedSearchResult  = resultItem
            ElseIf startPosition + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - startPosition < halfColumnLength Then
        'When search string is at the end of the text we show the rest of the string and align it to the end of the column
        formattedSearchResult = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
      Else
        If startPosition <= halfColumnLength Then
          formattedSearchResult  = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
        Else
          formattedSearchResult  = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - halfColumnLength, startPosition - halfColumnLength + columnLength, StringUtils.Direction.Both)
        End If
      End If

      ElseIf StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
      '       Formatting    OtherString  AutoTypeAheadDisplayFoundText SearchString

      ' Create a regular expression pattern with a white space and find the first index for the pattern after startPosiition
      'Then calculate the substring form that position
        
      Dim exprToFindEndOfWord As New Regex("\s", RegexOptions.IgnoreCase)
      ' The word end is the first whitespace at or after the end of the match. For "Senior
      ' Developer Role" with "dev" at 7, this is index 16, and with columnLength 20 the result is
      ' "Senior Developer".
      Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startPosition, 0), StringComparison.CurrentCultureIgnoreCase)
      If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startPosition + 1) Else endOfMatch = startPosition + 1
      If exprToFindEndOfWord.IsMatch(resultItem, endOfMatch) Then
        startPosition = exprToFindEndOfWord.Match(resultItem,endOfMatch).Index
      Else
        ' If the serach String is at the end of the resultItem and no white space is found after that, then set the start a the length of the resultItem
        startPosition = resultItem.Length
      End If
      ' If startPosition found is , greater than length of string, we format from the end of the string
      If startPosition > Len(resultItem) Then
        startPosition = Len(resultItem)
      End If
      'If the end of the word is behind or at the end of the column,the substring starts from the beginning of the string till the end of the word
      If startPosition <= columnLength Then
        formattedSearchResult  = resultItem.Substring(0, startPosition)
      Else
        ' Substring is taken to be displayed from the end of the word to the preceding "column length" number of characters
        formattedSearchResult  = StringUtils.GetSubstringWithWholeWords(resultItem, startPosition - columnLength, startPosition, StringUtils.Direction.Backward)
      End If
        End If
         'Assign the indexOfPrefix to the index of search string
       endPosition = formattedSearchResult.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
       
       If endPosition < 0 then
                Return False
       End If

            'If the formatted search result contains a newLine character, we substring till the newLine
            Dim exprToSubstringTillNewLine As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase)
            Dim newLine As Integer = -1
            ' This cuts at the first line break after the match, so a multi-line value yields only
            ' the matched line's tail. For example, "abc\r\ndev tools\r\nxyz" becomes "abc\r\ndev
            ' tools".
            If exprToSubstringTillNewLine.IsMatch(formattedSearchResult, endPosition) Then
                newLine = exprToSubstringTillNewLine.Match(formattedSearchResult, endPosition).Index
            End If

        If newLine > - 1 Then
         formattedSearchResult = formattedSearchResult.Substring(0, newLine)
        End If

      ' If the formatted search result contains a newLine character before the search String, the substring should start from after the newLine
      Dim exprToSubstingTillNewLineToBeginFromNewLine As New Regex("(" & vbCr & vbLf & "|" & vbLf & ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
      Dim newLineToBeginFormattedString As Integer = -1
      ' The RightToLeft search from endPosition finds the last line break before the match. The
      ' text is then restarted after it, so "abc\r\ndev tools" becomes "dev tools".
      If exprToSubstingTillNewLineToBeginFromNewLine.IsMatch(formattedSearchResult, endPosition) Then
        newLineToBeginFormattedString = exprToSubstingTillNewLineToBeginFromNewLine.Match(formattedSearchResult, endPosition).Index
      End If

      If newLineToBeginFormattedString > - 1 Then
        ' The length skipped is that of the matched break, 2 for CRLF and 1 for LF, so no stray
        ' carriage return is left at the start.
        formattedSearchResult = formattedSearchResult.Substring(newLineToBeginFormattedString + exprToSubstingTillNewLineToBeginFromNewLine.Match(formattedSearchResult, endPosition).Length)
      End If
            'Update the list
    If not String.IsNullOrEmpty(formattedSearchResult) AndAlso not resultList.Contains(formattedSearchResult) Then 
      resultList.Add(formattedSearchResult)
      'Set the searchPatternFound to true
      searchPatternFound = True
        End If
        End If
    
    Return searchPatternFound
  End Function

#End Region

#Region "Methods to Validate the Data"

    Public Overridable Sub Validate()
      ' *****************************************************************************************
      ' This function validates all of the controls based on their specific validation rules.
      ' You can also add an custom code to either override or add to the validation rules for
      ' any control.
      ' *****************************************************************************************

      ' Page.IsValid should be checked in the event handler for any Submit button before processing the event.

    
    End Sub

#End Region

#Region "Methods to Delete Data"

    ''' <summary>
    ''' A record not yet in the database is never deleted. Otherwise the key is rebuilt from the XML
    ''' string held in RecordUniqueId.
    ''' </summary>
    Public Overridable Sub Delete()
    ' *******************************************************************************
    ' Deletes this record from the database.
    ' ******************************************************************************
        If IsNewRecord Then
            Return
        End If
      Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)

          ' Delete the record from the database
      ApplicationsTable.DeleteRecord(pk)
        
    End Sub

#End Region

#Region "Methods to save/restore data to the session"

    ''' <summary>
    ''' Reload and rebind run inside a database transaction that is always ended in Finally. Any
    ''' error is shown to the user as a script alert instead of failing the request.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    Try
    ' This event occurs just before the page is rendered.
        
            DbUtils.StartTransaction
              
              RegisterPostback()

            ' Only reload the data if
            '    the page is not in an error state and
            '        the page is reloaded OR
            '        the data has been changed due to sorting/pagination/search etc.
              If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                LoadData()
                DataBind()
              End If
          Catch ex As Exception
              ' Report the error message to the end user
              MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
              DbUtils.EndTransaction
          End Try
  End Sub

#End Region

#Region "Get and Save control's view state"

    Protected Overrides Sub SaveControlsToSession()
        MyBase.SaveControlsToSession()
         
    End Sub

    
    Protected Overrides Sub ClearControlsFromSession()
        MyBase.ClearControlsFromSession()

        
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)

        ' This local name hides the property, so the property is assigned through Me. Blank or
        ' missing view state leaves IsNewRecord unchanged.
        Dim IsNewRecord As String = CType(ViewState("IsNewRecord"), String)
        If IsNewRecord IsNot Nothing AndAlso IsNewRecord.Trim <> "" Then
            ' The stored text is produced by Boolean.ToString in SaveViewState, so it is always
            ' "True" or "False".
            Me.IsNewRecord = Boolean.Parse(IsNewRecord)
        End If
        Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
          CheckSum = myCheckSum
        End If

       
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' Both values are written before MyBase.SaveViewState so they are included in the saved
        ' state.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = CheckSum
        
        Return MyBase.SaveViewState()
    End Function

#End Region

#Region "Helper Methods"

Public Overridable Function CreateWhereClause_StateDropDownList() As WhereClause
      ' By default, no where clause is added based on the dependent dropdowns.
      ' Change this method if you want to add a where clause.

      Dim wc As New WhereClause()
      Return wc
    End Function

    ''' <summary>
    ''' Populates a dropdownlistbox based on the where clause and order by passed to the function.
    ''' </summary>
    
    Protected Overridable Sub PopulateStateDropDownList(ByVal selectedValue As String, ByVal maxItems As Integer)

      
        ' Clearing first and inserting the placeholder at index 0 keeps "--PLEASE_SELECT--" as the
        ' first item after the states are appended.
        State.Items.Clear()

        ' Add the Please Select item if the field is not mandatory.
        
            State.Items.Insert(0, New ListItem(Page.GetResourceValue("Txt:PleaseSelect", "JobApplicationSystem"), "--PLEASE_SELECT--"))
        

        ' Add the items available in the Application table "State" field
        ' that use Web Property named "StateOption". The Web Property 
        ' "StateOption" identifies whether to show a State's postal 
        ' abbreviation or the full name. The available StateOption
        ' values are "Postal Abbreviation" and "Full Name".
        ' example: [Ny | New York].
        '
        MiscUtils.PopulateStates(State)	

        ' The stored value is matched in turn by item value, raw display text, and the column's
        ' formatted text. Only when all three fail is an item added, so a value outside the list
        ' still shows and round-trips.
        If Not selectedValue Is Nothing AndAlso Not selectedValue.Trim = "" AndAlso Not MiscUtils.SetSelectedValue(State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(State, selectedValue) AndAlso Not MiscUtils.SetSelectedDisplayText(State, ApplicationsTable.State.Format(selectedValue)) Then

				   ' Do not use selectedValue for the display text, use the deafult state's format as it
           ' would appear as a State def's postal abbreviation value.
			    Dim selectedDisplayText As String = ApplicationsTable.State.Format(selectedValue)
              
                ' A blank formatted text falls back to the raw value, so the added item always has
                ' a caption.
                If selectedDisplayText Is Nothing OrElse selectedDisplayText.Trim() = "" Then
                      selectedDisplayText = selectedValue
                  End If

                  ' If the selected value cannot be set, explicitly add an item with the 
                  ' selected value and display text as Invalid Item (selectedValue).
        MiscUtils.ResetSelectedItem(State, New ListItem(selectedDisplayText, selectedValue))
      End If
    End Sub
#End Region

#Region "Event Handlers"

      Protected Overridable Sub JobOpeningID_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
          

      End Sub

        ''' <summary>
        ''' A quick selector leaves its choice in session under this control's ClientID. Both value
        ''' and display text must be non-empty before the item is appended and selected.
        ''' </summary>
        Protected Overridable Sub State_SelectedIndexChanged(ByVal sender As Object, ByVal args As EventArgs)
          

          'Read the Value selected by the Quick Selector control and store it in the selectedValue variable.
          Dim selectedValue As String = CType(Page.Session(State.ClientID + "_SelectedValue"), String)

          'Read the DisplayField value selected by the Quick Selector contro
              Dim selectedDisplayText As String = CType(Page.Session(State.ClientID + "_SelectedDisplayText"), String)

              'Set the selected item in the control. If the item does not exist in the list add it.
              
              If selectedDisplayText <> "" AndAlso selectedValue <> "" Then
                  State.Items.Add(New System.Web.UI.WebControls.ListItem(selectedDisplayText, selectedValue))
                  State.SelectedIndex = State.Items.Count - 1
                   'Remove the data stored in the session by the quick selector control.
                  Page.Session.Remove(State.ClientID + "_SelectedValue")
                  Page.Session.Remove(State.ClientID + "_SelectedDisplayText")
             End If

          
      End Sub

      Protected Overridable Sub Address_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub AvaliableToStart_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub City_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub EmailAddress_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub FirstName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub HomePhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub LastName_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub SSN_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub WorkPhone_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub

        Protected Overridable Sub ZIP_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
          
        ' This function is executed when user changes the value of the user interface control.
        ' Add your code here.
          

      End Sub


#End Region

#Region "Properites"

    ''' <summary>
    ''' Kept per control instance. It is not placed in view state here.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
    
      Get
        Return _PreviousUIData
        End Get
      Set(ByVal value As Hashtable)
        _PreviousUIData = Value
      End Set
    
     End Property

     ' Declare the RecordUniqueId property in the base user control.
     
    Public Property RecordUniqueId() As String
      
      Get
        ' This holds the record's key as XML, as written by DataBind. It lives in view state, so
        ' it survives postbacks of this page only.
        Return CType(ViewState("BaseApplicationsRecordControl_Rec"), String)
      End Get
      Set(ByVal value As String)
        ViewState("BaseApplicationsRecordControl_Rec") = Value
        End Set
      
    End Property


    ''' <summary>
    ''' The base field is cast on every read, so it must hold an ApplicationsRecord or Nothing.
    ''' </summary>
    Public property DataSource() As ApplicationsRecord
          Get
              Return CType(Me._DataSource,ApplicationsRecord)
          End Get
          Set(ByVal value As ApplicationsRecord)
              Me._DataSource = value
          End Set
      End Property


            ''' <summary>
            ''' Restored from and saved to view state together with IsNewRecord.
            ''' </summary>
            Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property

 


        ' The following properties are added to the base controls to 
        ' support BaseClasses.Web.UI.WebControls.Grid.

    Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = Value
            End Set
        End Property

        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = Value
            End Set
        End Property

        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = Value
            End Set
        End Property

        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(ByVal value As Integer)
                ' TotalPages is recomputed only when PageSize is positive, so PageSize must be set
                ' first. For example, 45 records at 10 per page gives Ceiling(4.5), which is 5
                ' pages.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CType(Math.Ceiling(value / Me.PageSize), Integer)
                End If
                _TotalRecords = Value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property


      ''' <summary>
      ''' Each access searches this control's tree recursively. It returns Nothing when no TextBox
      ''' with this ID exists.
      ''' </summary>
      Public ReadOnly Property Address() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property City() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property JobOpeningID() As BaseClasses.Web.UI.WebControls.QuickSelector
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), BaseClasses.Web.UI.WebControls.QuickSelector)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property LastName() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.FileUpload
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.FileUpload)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property SSN() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
              Public ReadOnly Property State() As System.Web.UI.WebControls.DropDownList
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.DropDownList)
                    End Get   
                     
                  End Property
         
              Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
              Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  
      
        Public ReadOnly Property ZIP() As System.Web.UI.WebControls.TextBox
                get
                    Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.TextBox)
                End Get   
     
          End Property
  
  
    
              Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
                  get
                      Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
                    End Get   
                    
                  End Property
                  

#End Region

#Region " ModifyRedirectURL "

     'Overriding ModifyRedirectURL to include recordControl specific parameters.
     
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
    End Function

    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
    Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
    End Function

    ''' <summary>
    ''' GetRecord errors are ignored. A URL with "{" placeholders still needs a record, so that case
    ''' throws instead of expanding the placeholders to nothing.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
    Dim rec As ApplicationsRecord = Nothing
      Try
        rec = GetRecord()
      Catch
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt)
    End Function

    ' Overriding EvaluateExpressions to include recordControl specific parameters.
    
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession as Boolean) As String
      Dim rec As ApplicationsRecord = Nothing
      Try
        rec = GetRecord()
      Catch
      End Try
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      
      ' With includeSession False, the expressions are evaluated through the overload that takes
      ' an extra False.
      If includeSession 
        Return EvaluateExpressions(url, arg, rec, bEncrypt)
      End If
      Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
    End Function
  

    ' Overriding GetRecord to return the record instead of the Datasource
    
    Public Overridable Function GetRecord() As ApplicationsRecord
    
       ' Never returns Nothing. Without a DataSource the record of a kept RecordUniqueId is loaded,
       ' and otherwise a new empty record is returned, and it is not stored.
       If Not DataSource Is Nothing Then
         Return DataSource
       End If
       If RecordUniqueId IsNot Nothing AndAlso Not (RecordUniqueId.Trim = "") Then
         Return ApplicationsTable.GetRecord(RecordUniqueId, True)
       End If
       
      Return New ApplicationsRecord()
    End Function

#End Region

#Region "Public Advanced Functions"

  
    ''' <summary>
    ''' Precondition: the control sits on a BaseApplicationPage, or this cast throws.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
         Get
             Return CType(MyBase.Page, BaseApplicationPage)
         End Get
     End Property
#End Region

End Class

#End Region
    
End Namespace
