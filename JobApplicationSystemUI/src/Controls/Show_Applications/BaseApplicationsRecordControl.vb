#Region "Imports statements"

Imports System
' For Web Form field
Imports System.Web.UI.WebControls
' For HTML Form field
Imports System.Web.UI.HtmlControls

Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils
Imports System.Collections
Imports JobApplicationSystem.Business
Imports BaseClasses.Data
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_Applications

#Region "Section 1: Do not modify this section."

''' <summary>
''' Read-only record view of one application. It loads the record named by the URL or by view state,
''' binds it to literals, the photo and the map, refreshes the two child lists, and redirects to the
''' edit page.
''' </summary>
Public Class BaseApplicationsRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' AddressOf binds to the EvaluateFormula overload whose parameters match the delegate
        ''' type, when the control is constructed.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf Me.EvaluateFormula)

#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub

        ' Write your own code here.
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Setup the button events.
            AddHandler DialogEditButton.Click, AddressOf DialogEditButton_Click

        End Sub
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' The record comes from RecordUniqueId when one is stored, otherwise from the where clause
        ''' built from the URL.
        ''' </summary>
        Overridable Public Sub LoadData() 
            ' Load the Current Record either from the database or from the current context. 
            ' The control relies on CurrentRecord to load the data. 
       
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                ' Retrieving the record based on RecordUniqueId specified in the Url.
                Me.DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
                ' A key already stored from an earlier bind wins over the query string. After the
                ' first request, postbacks reload the same record even if the URL parameter would
                ' now resolve differently.
                Return
            End If

            ' Calculate the Current Record from the context.

            ' get the where clause for the control.
            Dim wc As WhereClause = CreateWhereClause()
            ' The panel is shown before the query so that a panel hidden on an earlier pass
            ' reappears. Each early return below hides it again, and SaveData reads this
            ' visibility to decide whether to save.
            Dim recCtl As Panel = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel") 
            If recCtl IsNot Nothing Then 
                recCtl.Visible = True 
            End If


            ' An override of CreateWhereClause may return Nothing or turn RunQuery off. The
            ' control then holds an empty new record with its panel hidden.
            If wc Is Nothing OrElse wc.RunQuery = False Then
                ' Initialize an empty record
                Me.DataSource = New ApplicationsRecord()
                If recCtl IsNot Nothing Then  
                    recCtl.Visible = False
                End If
                
                Return
            End If

            ' Run the query and get the total rows and the DataReader
            Dim recList As ApplicationsRecord() = BaseApplicationsTable.GetRecords(wc, Nothing, 0, 2)

            ' At most two rows are requested and only the first is used. With no rows, DataSource
            ' keeps its previous value and only the panel is hidden.
            If recList.Length = 0 Then 
                wc.RunQuery = False
                
                If recCtl IsNot Nothing Then 
                    recCtl.Visible = False
                End If
                
                Return
                
            End If
            ' The first match is fetched again by its key, so the record used is the single-record
            ' form rather than the list row.
            Me.DataSource = BaseApplicationsTable.GetRecord(recList(0).GetID().ToXmlString(), True)

        End Sub

        ' Populate the UI controls using the DataSource.
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface to the values from the database record
            ' for each field. The event where this is done is the Control.DataBinding event. At
            ' this time, however, the record and its values have already been retrieved from the
            ' database.

            ' The DataBind method also sets the visibility for each field according to the user's
            ' access to the field.

            ' The DataBind method also populates any drop-down, check box list, and radio button list data sources
            ' with the primary key values and display values from referenced tables.

            ' The DataBind method also populates any Parameter controls used in the data sources for any drop-down lists.

            ' The DataBind method is called for the header and footer when the header and footer data bind
             MyBase.DataBind()

            ' Session entries are cleared before the DataSource check, so this happens even when
            ' nothing is bound.
            Call ClearControlsFromSession()
           
            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' With no record, none of the fields or child lists below are bound.
                Return
            End If

            ' Call the Set functions which set the controls with the values from
            ' the record.
                
            Call SetAddress()
            Call SetAddressLabel()
            Call SetAvaliableToStart()
            Call SetAvaliableToStartLabel()
            Call SetCity()
            Call SetEmailAddress()
            Call SetEmailAddressLabel()
            Call SetFirstName()
            Call SetFirstNameLabel()
            Call SetGoogleMap()
            
            Call SetHomePhone()
            Call SetHomePhoneLabel()
            Call SetJobOpeningID()
            Call SetJobOpeningIDLabel()
            Call SetPhoto()
            Call SetSSN()
            Call SetSSNLabel()
            Call SetState()
            
            Call SetWorkPhone()
            Call SetWorkPhoneLabel()
            Call SetZIP()
        
            Call SetDialogEditButton()

            ' setting this property allows us to reset the current index of any dependent
            ' sub table control when the page is posted back.
            Me.IsNewRecord = True
            ' IsNewRecord stays True unless the record already exists. Delete and view state both
            ' read this flag, and RecordUniqueId is only replaced when the record has a key.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString() 
                End If
            End If

                
            ' Bind the buttons for EducationTableControl control.
            Dim EducationTableControlControl As EducationTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EducationTableControl"), EducationTableControl)
            ' The tab flag is fixed at False here, so the child list is reset only on a page
            ' refresh.
            Dim EducationTableControlParentControlIsTab As Boolean = False


            If (EducationTableControlParentControlIsTab) OrElse (Me.Page.IsPageRefresh) Then
                EducationTableControlControl.ResetControl
            End If
            Me.Page.SetControl("EducationTableControl")

            ' Bind the buttons for EmploymentHistoryTableControl control.
            Dim EmploymentHistoryTableControlControl As EmploymentHistoryTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
            ' As for the education list, only a page refresh resets the employment history list.
            Dim EmploymentHistoryTableControlParentControlIsTab As Boolean = False


            If (EmploymentHistoryTableControlParentControlIsTab) OrElse (Me.Page.IsPageRefresh) Then
                EmploymentHistoryTableControlControl.ResetControl
            End If
            Me.Page.SetControl("EmploymentHistoryTableControl")

        End Sub

        ' The following functions "set" the values of each user interface control
        ' based on the values from the record.

        Overridable Public Sub SetAddress()
            ' The formatted value is HTML-encoded because a Literal writes its Text into the page
            ' as is. An unspecified column falls back to the column's default value.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.Address)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.Address.Text = formattedValue
            Else
                Me.Address.Text = ApplicationsTable.Address.Format(ApplicationsTable.Address.DefaultValue) 
            End If
            If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.Address.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetAvaliableToStart()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AvaliableToStartSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.AvaliableToStart)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.AvaliableToStart.Text = formattedValue
            Else
                Me.AvaliableToStart.Text = ApplicationsTable.AvaliableToStart.Format(ApplicationsTable.AvaliableToStart.DefaultValue) 
            End If
            If Me.AvaliableToStart.Text Is Nothing OrElse Me.AvaliableToStart.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.AvaliableToStart.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetCity()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CitySpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.City)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.City.Text = formattedValue
            Else
                Me.City.Text = ApplicationsTable.City.Format(ApplicationsTable.City.DefaultValue) 
            End If
            If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.City.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetEmailAddress()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.EmailAddressSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.EmailAddress)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.EmailAddress.Text = formattedValue
            Else
                Me.EmailAddress.Text = ApplicationsTable.EmailAddress.Format(ApplicationsTable.EmailAddress.DefaultValue) 
            End If
            If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.EmailAddress.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetFirstName()
            ' The full name is shown for any created record, unlike the other fields, which check
            ' whether their own column was specified. With first name X and last name Y the text
            ' is "X Y".
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.IsCreated Then 
                Dim formattedValue As String = Me.EvaluateFormula("FirstName + "" "" + LastName", Me.DataSource)

                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)

                Me.FirstName.Text = formattedValue
            Else
                Me.FirstName.Text = ApplicationsTable.FirstName.Format(ApplicationsTable.FirstName.DefaultValue)
            End If
            If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.FirstName.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetHomePhone()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.HomePhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.HomePhone)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.HomePhone.Text = formattedValue
            Else
                Me.HomePhone.Text = ApplicationsTable.HomePhone.Format(ApplicationsTable.HomePhone.DefaultValue) 
            End If
            If Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.HomePhone.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetJobOpeningID()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.JobOpeningIDSpecified Then
                Dim isExpandable As Boolean
                Dim formattedValue As String = ""
                ' The display-as lookup is only tried for a foreign key on a single column that is
                ' set to show another column.
                isExpandable = ApplicationsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(ApplicationsTable.JobOpeningID)
                If isExpandable AndAlso ApplicationsTable.JobOpeningID.IsApplyDisplayAs Then
                    ' This FK column is configured to show a non-key column from the source table.
                    formattedValue = BaseApplicationsTable.GetDFKA(Me.DataSource.JobOpeningID.ToString(), ApplicationsTable.JobOpeningID, Nothing)
                    ' When the lookup finds nothing, the formatted key value is shown instead.
                    If formattedValue Is Nothing Then
                        formattedValue = Me.DataSource.Format(ApplicationsTable.JobOpeningID)
                    End If
                Else
                    ' Display the key value itself.
                    formattedValue = Me.DataSource.JobOpeningID.ToString()
                End If
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.JobOpeningID.Text = formattedValue
            Else
                Me.JobOpeningID.Text = ApplicationsTable.JobOpeningID.Format(ApplicationsTable.JobOpeningID.DefaultValue) 
            End If
            If Me.JobOpeningID.Text Is Nothing OrElse Me.JobOpeningID.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.JobOpeningID.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetPhoto()
            ' The photo is hidden instead of showing a non-break space when no image is stored.
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.PhotoSpecified Then
                Me.Photo.Attributes.Add("onclick", "gPersist=true;") 
                Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();") 
                Dim formattedValue As String = System.Web.HttpUtility.HtmlEncode(ApplicationsTable.Photo.Name)
                
                If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                    formattedValue = System.Web.HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%")) 
                End If
                
                ' The script is passed as a string to delayRolloverPopup, so its inner quotes are
                ' escaped with \". The table name, the URL-encoded record ID and the column name
                ' are encrypted, and the numbers are passed through as written.
                Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);" & "delayRolloverPopup(""PageMethods.GetImage(\""" + Me.Page.Encrypt("Applications", True) + "\"", \""" + Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID().ToString()), True) + "\"", \""" + Me.Page.Encrypt("Photo", True) + "\"", \""" + BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0,formattedValue.Length)) + "\"", \""" + Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") + "\""" + ", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);") 
                ' The image URL carries the key as ToXmlString, while the rollover script above
                ' carries GetID().ToString() URL-encoded. Each must stay in the form its reader
                ' expects.
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(ApplicationsTable.Photo, Me.Page.Encrypt("Applications", True), Me.Page.Encrypt("Photo", True), Me.Page.Encrypt(Me.DataSource.GetID().ToXmlString(), True), 100)
                Me.Photo.Visible = True
            Else
                Me.Photo.Visible = False
            End If

        End Sub
        
        Overridable Public Sub SetSSN()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SSNSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.SSN)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.SSN.Text = formattedValue
            Else
                Me.SSN.Text = ApplicationsTable.SSN.Format(ApplicationsTable.SSN.DefaultValue) 
            End If
            If Me.SSN.Text Is Nothing OrElse Me.SSN.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.SSN.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetState()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.StateSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.State)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.State.Text = formattedValue
            Else
                Me.State.Text = ApplicationsTable.State.Format(ApplicationsTable.State.DefaultValue) 
            End If
            If Me.State.Text Is Nothing OrElse Me.State.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.State.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetWorkPhone()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.WorkPhoneSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.WorkPhone)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.WorkPhone.Text = formattedValue
            Else
                Me.WorkPhone.Text = ApplicationsTable.WorkPhone.Format(ApplicationsTable.WorkPhone.DefaultValue) 
            End If
            If Me.WorkPhone.Text Is Nothing OrElse Me.WorkPhone.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.WorkPhone.Text = "&nbsp;"
            End If

        End Sub
        
        Overridable Public Sub SetZIP()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ZIPSpecified Then
                Dim formattedValue As String = Me.DataSource.Format(ApplicationsTable.ZIP)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
                Me.ZIP.Text = formattedValue
            Else
                Me.ZIP.Text = ApplicationsTable.ZIP.Format(ApplicationsTable.ZIP.DefaultValue) 
            End If
            If Me.ZIP.Text Is Nothing OrElse Me.ZIP.Text.Trim = "" Then
                ' Instead of empty cell, make the table cell display a non-break space
                Me.ZIP.Text = "&nbsp;"
            End If

        End Sub
        

        ' The following functions set the labels for each user interface control based on the field metadata.

        
        Overridable Public Sub SetAddressLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetAddressLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub SetAvaliableToStartLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetAvaliableToStartLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub SetEmailAddressLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetEmailAddressLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub SetFirstNameLabel()
            ' The label is set from a formula made of a single string literal, so its text is
            ' exactly that literal.
            FirstNameLabel.Text = Me.EvaluateFormula("""Name""")

        End Sub
        Overridable Public Sub SetGoogleMap()
            ' Address, City and State are joined with commas and no spaces, so "A", "B" and "C"
            ' give "A,B,C". ZIP is not included, and 300 and 150 are passed to the GoogleMap
            ' formula as written.
            GoogleMap.Text = Me.EvaluateFormula("GoogleMap(Address + "","" + City + "","" + State,300,150,null,null)")

        End Sub
        
        Overridable Public Sub SetHomePhoneLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetHomePhoneLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub SetJobOpeningIDLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetJobOpeningIDLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub SetSSNLabel()
            SSNLabel.Text = Me.EvaluateFormula("""Social Security""") 
        End Sub
        
        Overridable Public Sub SetWorkPhoneLabel()
        ' Override this function to set the label's Text, ToolTip and Visible properties.
        ' Please rename this function to SetWorkPhoneLabel(ByVal label As System.Web.UI.WebControls.Literal, ByVal renderingContainer As System.Web.UI.Control)
        ' This way you can call this function for any number of Literal controls.
        
        End Sub
        ' Set the labels and validators for each user interface control based on the field metadata.
        
        Overridable Public Sub ResetControl()
        End Sub

''' <summary>
''' Main overload; all others end here. It evaluates a formula against a record or an explicit set
''' of variables and returns the result as text.
''' </summary>
Public Overridable Overloads Function EvaluateFormula(ByVal formula As String _
                        , ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord _
                        , ByVal format As String _
                        , ByVal variables As IDictionary(Of String, Object) _
                        , ByVal includeDS As Boolean _
                        , ByVal e As FormulaEvaluator) As String
        ' Can specify either record instance containing the context
        ' or the dictionary of key/value pairs to be used for formula evaluation
        If e Is Nothing Then  ' Create new evaluator and initialize variables dictionary. Re-use existing evaluator if specified
            e = New FormulaEvaluator()
        End If
        ' The variables are cleared even when the caller passes in an evaluator, so a reused
        ' evaluator never keeps values from an earlier call. Only the dictionary passed in this
        ' call is visible.
        e.Variables.Clear()
        Dim result As Object
        If variables IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, Object) In variables
                e.Variables.Add(kvp.Key, kvp.Value)
            Next
        End If
        ' With no record given, the formula reads fields from this control's current DataSource.
        ' If that is Nothing, the formula runs without a record.
        If dataSourceForEvaluate Is Nothing Then
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        result = e.Evaluate(formula)
        ' A formula that yields Nothing gives an empty string, never Nothing, so callers can
        ' assign the result to Text directly.
        If result Is Nothing  Then
            Return ""
        Else If Not String.IsNullOrEmpty(format) 
            ' The format argument is applied only when the formula does not call Format( itself,
            ' so a value is never formatted twice. With format given and a formula containing
            ' "Format(", the plain ToString of the result is returned.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
        Return result.ToString
    End Function

    ''' <summary>
    ''' The shorter overloads below only fill in defaults: includeDS True, no variables, a new
    ''' evaluator, and this control's DataSource when no record is given.
    ''' </summary>
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function
    
    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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
        Overridable Public Sub RegisterPostback()
        ' When a user interface control is enabled, is set as read-write
        ' and supports post-back events, add it to the control's page to
        ' receive post-back notifications. Do not call Page.RegisterPostback
        ' for controls that depend on data-source based validation because
        ' the validation may change the data source, which will result in
        ' the changed values being saved instead of the form values.
        ' Do not use Page.RegisterPostback in the *_OnLoad functions
        ' because the name created from the _Id property may change
        ' between the load and render events.
        
        End Sub

        ' Update the Record with data from the user interface.
        Public Overridable Sub SaveData() 
            ' Save the data from the user interface into the database.
            ' Make sure that the DataSource is initialized.
            Call Me.LoadData()

            Dim recCtl As Panel = BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsRecordControlPanel") 
            ' A hidden panel means LoadData found no record, so nothing is validated or written.
            If Not IsNothing(recCtl) AndAlso Not recCtl.Visible Then
                ' this is important. else empty tables may be updated with null data.
                Return
            End If
            
            If IsNothing(Me.DataSource) Then
                ' Can happen if they click save on an empty webtab.
                Return
            End If

            ' Validate the data before doing the save.
            Me.Validate()

            ' Read the data from the UI controls into the appropriate record objects.
            Me.GetUIData()
            
            ' Save the record if any columns were changed.
            If Me.DataSource.IsAnyValueChanged Then
                  ' The record is written only when some column changed. The flags below are still
                  ' set, so PreRender reloads either way.
                  Me.DataSource.Save()
            End If
            
            ' Setting DataChanged to true to request the page reload after save.
            Me.DataChanged = True
            ' ResetData makes Control_PreRender run LoadData and DataBind again for this request.
            Me.ResetData = True
            
            Dim EducationTableControlControl As EducationTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EducationTableControl"), EducationTableControl)
            ' The child lists are saved after the parent record, even when the parent had no
            ' changes.
            EducationTableControlControl.SaveData()

            Dim EmploymentHistoryTableControlControl As EmploymentHistoryTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl)
            EmploymentHistoryTableControlControl.SaveData()

        End Sub

        ' Get the data from all user interface controls needed to update the
        ' database record object.
        Overridable Public Sub GetUIData()

            ' Every Get* method in this class is empty. Unless an override fills one in, GetUIData
            ' writes nothing to the record.
            Call GetAddress()
            
            Call GetAvaliableToStart()
            
            Call GetCity()
            
            Call GetEmailAddress()
            
            Call GetFirstName()
            
            
            Call GetHomePhone()
            
            Call GetJobOpeningID()
            
            
            Call GetSSN()
            
            Call GetState()
            
            Call GetWorkPhone()
            
            Call GetZIP()
            

        End Sub
        
        Overridable Public Sub GetAddress()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.Address) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetAvaliableToStart()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.AvaliableToStart) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetCity()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.City) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetEmailAddress()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.EmailAddress) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetFirstName()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.FirstName) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        
        Overridable Public Sub GetHomePhone()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.HomePhone) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetJobOpeningID()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.JobOpeningID) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        
        Overridable Public Sub GetSSN()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.SSN) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetState()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.State) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetWorkPhone()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.WorkPhone) or the actual control instead of the columnUniqueName.
            
        End Sub
        
        Overridable Public Sub GetZIP()
        ' Write the code to get values from a user interface control specified in your custom code file and place them in the dictionary
        ' or the Record. You can specify the column name(by ApplicationsTable.ZIP) or the actual control instead of the columnUniqueName.
            
        End Sub
        

        ' Create the search criteria to
        ' retrieve the current record. This is called by the LoadData method
        ' when populating the current record.
        Overridable Public Function CreateWhereClause() As WhereClause

            Dim criteriaHasBeenSpecified As Boolean = False   ' Track whether any search fields have been provided.
            Dim wasCriteriaSpecified As Boolean = False
            Dim wasAnySearchCriteriaIncorrect As Boolean = False
            ' The filter on the table instance is cleared so no filter from an earlier use stays
            ' applied to this query.
            ApplicationsTable.Instance.InnerFilter = Nothing
            Dim wc As WhereClause = New WhereClause()
            Dim urlValue As String	
            ' The parameter is decrypted before use. A missing, blank or undecryptable value stops
            ' the page with the localized error, with {URL} replaced by "Applications".
            urlValue = Me.Page.Decrypt(Me.Page.Request.QueryString("Applications"))			
            If urlValue Is Nothing OrElse urlValue.Trim = "" Then
                    Throw New System.Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Applications"))
            End If	
            ' store the value in the Session so that it can be used later in the page life cycle	
            System.Web.HttpContext.Current.Session("QueryString in Show-Applications") = urlValue
            ' An XML key has the ID0 value pulled out of it. Any other text is compared to ID0 as
            ' it stands.
            If BaseClasses.Data.KeyValue.IsXmlKey(urlValue) Then
                ' The key in the "Table_Column,Table_Column" format is specified
                Dim pkValue As KeyValue = KeyValue.XmlToKey(urlValue)
                wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(ApplicationsTable.ID0))
            Else
                ' Simple urls such as "?Table/ColumnValue" are specified  
                wc.iAND(ApplicationsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, urlValue)
            End If

            Return wc

        End Function
                
        ''' <summary>
        ''' Returns a where clause with no conditions, after clearing the inner filter the same way
        ''' as the overload above.
        ''' </summary>
        Overridable Public Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
                ApplicationsTable.Instance.InnerFilter = Nothing
                Dim appPath As String = cType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
                Dim wc As WhereClause = New WhereClause()
                Dim hasCriteria As Boolean = False
                Dim wasSomeCriteriaIncorrect As Boolean = False
                Return wc
                
        End Function

        ''' <summary>
        ''' Same as the full overload with stripHTML False, so markup in the inputs is matched and
        ''' counted as text.
        ''' </summary>
        Overridable Public Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
            ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
            ByVal resultList As ArrayList) As Boolean
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function
                
        ''' <summary>
        ''' Builds one display suggestion from resultItem for the typed prefixText and appends it to
        ''' resultList. The autoTypeAheadSearch mode decides whether a match counts, and
        ''' AutoTypeAheadDisplayFoundText decides which columnLength-wide window of the text is
        ''' shown.
        ''' </summary>
        Overridable Public Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
            ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
            ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
            
            ' HTML is stripped from both strings before any position is computed, so tags never
            ' count toward foundTextLoc or columnLength.
            If stripHTML Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' Both strings are upper-cased in the current culture, so the search ignores case. The
            ' result is -1 when prefixText does not occur at all, and 0 only for a match at the
            ' very start.
            Dim foundTextLoc As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim suggestion As String = ""
            Dim inWordFound As Boolean = False
            Dim suggestionAdded As Boolean = False
            ' If we only want words that start with search string...
            If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundTextLoc <> 0) Then
            
                ' This regex returns the first in-word match. eg: "app" in "still apples" will match for apples.
                Dim regexInWordSoFar As System.Text.RegularExpressions.Regex = _
                            New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), _
                            System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' If the regex matches, then check if the match is at beginning of word. Discard any other match.
                If regexInWordSoFar.IsMatch(resultItem) Then
                    ' The separator pattern is placed before prefixText in the regex, so the index
                    ' found is that of the separator, not the prefix. With separator "[ ]", "app"
                    ' in "still apples" gives index 5 (the space), not 6.
                    ' AutoTypeAheadWordSeparators must therefore be a valid regex fragment.
                    foundTextLoc = regexInWordSoFar.Match(resultItem).Index
                    inWordFound = True
                End If
                
                If foundTextLoc >= 0 AndAlso resultItem.Chars(foundTextLoc).ToString <> " " Then
                    Dim regexInWordCompleteText As System.Text.RegularExpressions.Regex = _
                                New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), _
                                System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If regexInWordCompleteText.IsMatch(resultItem) Then
                        foundTextLoc = regexInWordCompleteText.Match(resultItem).Index
                        inWordFound = True
                    End If
                End If
            End If
            ' If wordsstartingwithsearchstring option is on, do a search only if we matched at beginning or a word begins with the search
            ' string else do a contains search.
            If foundTextLoc = 0 Or inWordFound = True Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim regexWordBeginningText As System.Text.RegularExpressions.Regex = _
                                    New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), _
                                    System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regexWordBeginningText.IsMatch(resultItem) Then
                        foundTextLoc = regexWordBeginningText.Match(resultItem).Index
                        inWordFound = True
                    End If
                
                    ' if there is enough room to display all the text from foundTextLoc, show the entire text
                    ' otherwise adjust the starting point so we can display columnLength text.
                    If (Len(resultItem) - (foundTextLoc)) <= columnLength Then
                        ' if the match is at the beginning, don't specify the beginning otherwise
                        ' substr will truncate the beginning whitespace ctce entry.
                        If foundTextLoc = 0 Then
                            suggestion = resultItem
                        Else
                            ' The whole tail from the match fits, so it is used as it is. Index 0
                            ' keeps the full string, including any leading whitespace.
                            suggestion = resultItem.Substring(foundTextLoc)
                        End If
                    Else
                        ' The text from the match is longer than columnLength, so a window of
                        ' columnLength characters starting at the match is cut to whole words. A
                        ' 50-character item matched at 10 with columnLength 30 gives the window 10
                        ' to 40.
                        suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundTextLoc, foundTextLoc + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                
                Else If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' VB "/" divides as floating point and the Integer assignment rounds half to
                    ' even, so columnLength 25 gives 12 and columnLength 27 gives 14. This
                    ' half-width is used below to center the window on the match.
                    Dim rememberLoc As Integer = columnLength / 2
                    If Len(resultItem) <= columnLength Then
                        suggestion = resultItem
                    Else
                        ' We have more text than will fit. If there at least half a controlto the right, then
                        ' we will go half a control to the left; otherwise, avoid a string from the right.
                        If foundTextLoc + Len(prefixText) >= Len(resultItem) - 1 Or Len(resultItem) - foundTextLoc < rememberLoc Then
                            ' The match sits near the end, or fewer than rememberLoc characters
                            ' follow it, so the last columnLength characters are shown.
                            suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                        Else
                            If foundTextLoc <= rememberLoc Then
                                ' The match lies within the first half-width, so the window starts
                                ' at 0 rather than at a negative offset.
                                suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                            Else
                                ' The window starts rememberLoc characters before the match. With
                                ' columnLength 20 and a match at 35 in a 60-character item, this
                                ' is 25 to 45.
                                suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, (foundTextLoc) - rememberLoc, foundTextLoc - rememberLoc + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                        
                            End If
                        End If
                    End If
                Else If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    ' In this mode the suggestion ends at the end of the matched word. The next
                    ' whitespace after the matched text marks that end, and the string end is used
                    ' when there is none.
                    Dim regexWordEndText As System.Text.RegularExpressions.Regex = _
                                    New System.Text.RegularExpressions.Regex("\s", _
                                    System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundTextLoc, 0), System.StringComparison.CurrentCultureIgnoreCase)
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundTextLoc + 1) Else endOfMatch = foundTextLoc + 1
                    If regexWordEndText.IsMatch(resultItem, endOfMatch) Then
                        foundTextLoc = regexWordEndText.Match(resultItem, endOfMatch).Index
                    Else
                        foundTextLoc = resultItem.Length
                    End If
                    If foundTextLoc > Len(resultItem) Then
                        foundTextLoc = Len(resultItem)
                    End If
                    ' For "still apples here" with the match at 6, the word ends at 12. With
                    ' columnLength 20, 12 <= 20 gives "still apples". A longer run keeps the last
                    ' columnLength characters, cut to whole words.
                    If foundTextLoc <= columnLength Then
                        suggestion = resultItem.Substring(0, foundTextLoc)
                    Else
                        suggestion = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundTextLoc - columnLength, foundTextLoc, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If
                End If
            
                ' Trimming the window to whole words can cut the typed text out. A suggestion that
                ' no longer contains prefixText, compared case-insensitively in the current
                ' culture, is rejected.
                Dim relativeFoundTextLoc As Integer = suggestion.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                If relativeFoundTextLoc < 0 Then
                    Return False
                End If
                Dim firstNewlineLoc As Integer = -1
                Dim regexNewline As System.Text.RegularExpressions.Regex = _
                        New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", _
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' relativeFoundTextLoc was computed before any cut. Cutting at the first line
                ' break after the match only removes text to the right, so the index is still
                ' valid for the backward search below.
                If regexNewline.IsMatch(suggestion, relativeFoundTextLoc) Then
                    firstNewlineLoc = regexNewline.Match(suggestion, relativeFoundTextLoc).Index
                End If
                If firstNewlineLoc > -1 Then
                     suggestion = suggestion.Substring(0, firstNewlineLoc)
                End If
                Dim lastNewlineLoc As Integer = -1
                Dim regexLastNewline As System.Text.RegularExpressions.Regex = _
                        New System.Text.RegularExpressions.Regex("(" & ControlChars.CrLf & "|" & ControlChars.Lf & ")", _
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                ' The RightToLeft search starts at the match and runs toward the start, so it
                ' finds the last line break before the match. Text up to and including that break
                ' is dropped, leaving only the line that holds the match.
                If regexLastNewline.IsMatch(suggestion, relativeFoundTextLoc) Then
                    lastNewlineLoc = regexLastNewline.Match(suggestion, relativeFoundTextLoc).Index
                End If
                If lastNewlineLoc > -1 Then
                     ' The match is re-run only to get its length, so that a CR LF pair (two
                     ' characters) and a lone LF (one) are both removed completely.
                     suggestion = suggestion.Substring(lastNewlineLoc + regexLastNewline.Match(suggestion, relativeFoundTextLoc).Length)
                End If
                ' Empty and duplicate suggestions are not added. The function returns True only
                ' when this call added an entry.
                If Not String.IsNullOrEmpty(suggestion) AndAlso Not resultList.Contains(suggestion) Then
                    resultList.Add(suggestion)
                    suggestionAdded = True
                End If
                
            End If
            Return suggestionAdded
        End Function

        ' Functions to validate all of the user interface controls.
        ' Override this function in BaseApplicationsRecordControl.vb file to add any
        ' additional validations. It is recommended you perform all your custom validations here.

        Overridable Public Overloads Sub Validate()
            ' Write your custom validation here that involves any number of fields on this control.
            
        End Sub

        Public Overridable Overloads Sub Delete()
            ' A record that was never saved has no key, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If
            ' RecordUniqueId holds the key in XML form, as DataBind stores it from ToXmlString.
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
            BaseApplicationsTable.DeleteRecord(pk)
            Return

        End Sub


        ' Execute any code after rendering
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
                    
            Try
                DbUtils.StartTransaction
                
                Me.RegisterPostback
                ' After an error, the page is not reloaded, so the user keeps the values shown.
                ' Otherwise a refresh or a save reloads the record.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OR Me.DataChanged OR Me.ResetData) Then
                    Call Me.LoadData()
                    Call Me.DataBind()
                End If
            Catch ex As Exception
                ' Any failure while reloading is shown as a script alert rather than ending the
                ' request.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                ' The transaction is ended whether or not the reload failed.
                DbUtils.EndTransaction
            End Try
            
           
        End Sub

        Protected Overrides Sub SaveControlsToSession()
        
            MyBase.SaveControlsToSession()

        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
        End Sub

        ' To customize, override this method in ApplicationsRecordControl.
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' Both values are kept as strings in view state. A missing or blank entry leaves the
            ' property unchanged.
            Dim newRecordFlag As String = CType(Me.ViewState("IsNewRecord"), String)
            If newRecordFlag IsNot Nothing AndAlso newRecordFlag.Trim <> "" Then
                IsNewRecord = Boolean.Parse(newRecordFlag)
            End If
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                CheckSum = myCheckSum
            End If
            
        End Sub

        ' To customize, override this method in ApplicationsRecordControl.
        Protected Overrides Function SaveViewState() As Object
            ' These values are written before MyBase.SaveViewState runs so that they are part of
            ' the state it returns. Moving these lines after the base call would lose them.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()

        End Function
        
        Overridable Sub SetDialogEditButton()
        End Sub
        
        Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            ' {PK} is replaced with this record's key when ModifyRedirectUrl evaluates the URL's
            ' expressions.
            Dim url As String = "../Applications/Edit-Applications.aspx?Applications={PK}"
            ' A RedirectStyle given on this request is passed on to the edit page.
            If (Me.Page.Request("RedirectStyle") <> "")Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If

            Dim shouldRedirect As Boolean = True
            Dim errorMessage As String = ""
            Try
                DbUtils.StartTransaction
                url = Me.ModifyRedirectUrl(url, "",TRUE)
                url = Me.Page.ModifyRedirectUrl(url, "",TRUE)
            Catch ex As Exception
                ' On failure the transaction is rolled back and the page is marked as in error, so
                ' no redirect happens and PreRender skips the reload.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                ' The current error handling mechanism displays only one error.
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction
            End Try
            If shouldRedirect Then
                ' Control values are saved to session before the redirect, because the redirect
                ' ends processing of this request.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        
        
#End Region

#Region "Properties"

        Public Overridable Property PreviousUIData As Hashtable = New Hashtable
        
        ''' <summary>
        ''' The key lives in view state, so it survives postbacks. LoadData prefers it over the URL
        ''' parameter once DataBind has set it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(ViewState("BaseApplicationsRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                ViewState("BaseApplicationsRecordControl_Rec") = value
            End Set
        End Property
        Private _checkSum As String
        
        ''' <summary>
        ''' This gives a typed view of the same _DataSource field the base class holds.
        ''' </summary>
        Public Shadows Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord)
            End Get
            Set(ByVal value As JobApplicationSystem.Business.ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property

        Overridable Public Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property

                
        ' Pagination properties for Gen files	
        	Private _TotalPages As Integer = -1

        
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _PageIndex As Integer = -1

            
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        	Private _PageSize As Integer = -1

        
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property
        Private _TotalRecords As Integer = -1

            
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                If Me.PageSize > 0 Then
                    ' TotalPages is updated only when PageSize is positive. For 45 records and a
                    ' page size of 10, Ceiling(4.5) gives 5.
                    Me.TotalPages =  CInt(Math.Ceiling(value / Me.PageSize))
                End If
                Me._TotalRecords = value
            End Set
        End Property
        
        Private _DisplayLastPage As Boolean
        
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

    
        ' ---- Public properties corresponding to visible columns ----

        '   ---- Address field ----
        
        Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
            Get
                ' Each access searches the control tree again and returns Nothing when no control
                ' has this ID. The Set methods then fail on .Text.
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- AvaliableToStart field ----
        
        Public ReadOnly Property AvaliableToStart() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStart"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property AvaliableToStartLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AvaliableToStartLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- City field ----
        
        Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
     
        '   ---- DialogEditButton button ----
        
        Public ReadOnly Property DialogEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
    
        '   ---- EmailAddress field ----
        
        Public ReadOnly Property EmailAddress() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddress"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property EmailAddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EmailAddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- FirstName field ----
        
        Public ReadOnly Property FirstName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property FirstNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "FirstNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property GoogleMap() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "GoogleMap"), System.Web.UI.WebControls.Literal)
            End Get
        End Property


     
        '   ---- HomePhone field ----
        
        Public ReadOnly Property HomePhone() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhone"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property HomePhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "HomePhoneLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- JobOpeningID field ----
        
        Public ReadOnly Property JobOpeningID() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningID"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property JobOpeningIDLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningIDLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- Photo field ----
        
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property
    
     
        '   ---- SSN field ----
        
        Public ReadOnly Property SSN() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSN"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property SSNLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SSNLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- State field ----
        
        Public ReadOnly Property State() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
     
        '   ---- Title field ----
        
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        '   ---- WorkPhone field ----
        
        Public ReadOnly Property WorkPhone() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhone"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property WorkPhoneLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "WorkPhoneLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
     
        '   ---- ZIP field ----
        
        Public ReadOnly Property ZIP() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
#End Region

#Region "Helper Properties"
    
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As ApplicationsRecord
            rec = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            ' Errors from GetRecord are discarded. They matter only when the URL holds a {…}
            ' expression that needs a record; a URL without braces is evaluated with rec Nothing.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New System.Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As ApplicationsRecord 
            rec = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New System.Exception(Me.Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' includeSession picks the overload; the five-argument call passes False on.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

    ''' <summary>
    ''' The in-memory record is preferred, then a fetch by the stored key. With neither, a localized
    ''' error is thrown.
    ''' </summary>
    Public Overridable Function GetRecord() As ApplicationsRecord
        If (Not Me.DataSource Is Nothing) Then
            Return Me.DataSource
        Else If Me.RecordUniqueId IsNot Nothing Then
            Return BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
        Else
            ' Localization.
            Throw New System.Exception(Me.Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End If
    End Function

    
    ''' <summary>
    ''' CType throws if this control is placed on a page that does not derive from
    ''' BaseApplicationPage.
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
