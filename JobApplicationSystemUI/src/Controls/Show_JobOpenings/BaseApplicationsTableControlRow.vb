' Shows one applications record as a read-only row under a job opening and handles that row's
' delete and edit buttons. Load attaches the button handlers. PreRender reloads and rebinds inside
' a transaction when the page is refreshed or DataChanged or ResetData is set. LoadData fetches
' the record by RecordUniqueId. DataBind writes each field into a Literal, HTML-encoding record
' values and falling back to "&nbsp;", then stores the record's key as XML back into
' RecordUniqueId and view state. Delete and SaveData rely on that stored key and flag the
' enclosing ApplicationsTableControl so it reloads; SaveData also needs a JobOpeningsRecordControl
' on the page to supply the foreign key.
#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_JobOpenings

#Region "Section 1: Do not modify this section."

    ''' <summary>
    ''' Row control bound to one ApplicationsRecord. Its child controls are not held in fields: each
    ''' helper property looks them up by id on every access, so they must exist in the row's markup
    ''' under those exact ids.
    ''' </summary>
    Public Class BaseApplicationsTableControlRow
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Delegate bound to this row instance's EvaluateFormula overload that matches the delegate
        ''' signature, so data-layer formula code can call back into this row and evaluate against
        ''' its record.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

#Region "Section 2: This region handles the page_load event."

        ''' <summary>
        ''' Empty handler wired to Init, left for derived classes to override as an early lifecycle
        ''' hook.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        End Sub ' Control_Init

        ''' <summary>
        ''' The handlers are added on every Load because handlers added with AddHandler do not
        ''' survive a postback. ASP.NET raises postback Click events after Load, so adding them here
        ''' is early enough for the click of the current request.
        ''' </summary>
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Returning the confirm result from onClick cancels the image button's postback when
            ' the user declines, so DeleteRowButton_Click runs only after the user confirms.
            Me.DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click

        End Sub ' Control_Load

        ''' <summary>
        ''' With a non-blank key, the record is fetched from the table and the method returns before
        ''' the fallback. With a missing or blank key, a fresh ApplicationsRecord is used, so
        ''' DataBind and the Set methods always have a record to read.
        ''' </summary>
        Public Overridable Sub LoadData()
            If Not RecordUniqueId Is Nothing AndAlso Not RecordUniqueId.Trim() = "" Then
                DataSource = BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If
            DataSource = New JobApplicationSystem.Business.ApplicationsRecord()

        End Sub 'LoadData

        ''' <summary>
        ''' Binding order matters: the base binding and the session clear run first, then every
        ''' field and button setter, and only after that are IsNewRecord and RecordUniqueId
        ''' refreshed from the bound record.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()

            ' The override of ClearControlsFromSession here only calls the base version, so any
            ' saved values it clears are the base class's.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If DataSource Is Nothing Then
                Return
            End If

            ' Call the Set methods for each controls on the panel
            Me.SetAddress()
            ' Each field's value setter runs before its label setter. The label setters are empty
            ' overridable hooks, so the label Literals keep whatever text the markup gives them.
            Me.SetAddressLabel()
            Me.SetAvaliableToStart()
            Me.SetAvaliableToStartLabel()
            Me.SetCity()
            Me.SetCityLabel()
            Me.SetEmailAddress()
            Me.SetEmailAddressLabel()
            Me.SetFirstName()
            Me.SetFirstNameLabel()
            Me.SetHomePhone()
            Me.SetHomePhoneLabel()
            Me.SetLastName()
            Me.SetLastNameLabel()
            ' SetPhoto has no label counterpart. It toggles the image's visibility instead of
            ' writing text.
            Me.SetPhoto()
            Me.SetSSN()
            Me.SetSSNLabel()
            Me.SetState()
            Me.SetStateLabel()
            Me.SetWorkPhone()
            Me.SetWorkPhoneLabel()
            Me.SetZIP()
            Me.SetZIPLabel()

            ' Both button setters are empty hooks, so the buttons keep their markup settings
            ' unless a derived class overrides them.
            Me.SetDeleteRowButton()
            Me.SetEditRowButton()

            ' IsNewRecord starts True and turns False only for a record whose IsCreated is True.
            ' Delete reads this flag and does nothing for a new record, and SaveViewState carries
            ' the flag to the next postback.
            Me.IsNewRecord = True
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False

                ' When GetID returns Nothing, RecordUniqueId keeps its earlier value. Otherwise
                ' the key is stored as XML, the form that Delete parses with KeyValue.XmlToKey and
                ' that LoadData and GetRecord pass back to the table fetch.
                If Not Me.DataSource.GetID() Is Nothing Then
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString
                End If
            End If

            Dim screenType As Boolean = False

        End Sub 'DataBind

        ' to customize the presentation of the data on the panel, override 
        ' any or all of the following methods in a derived class and populate
        ' the following "Set" methods with your own logic.

        Public Overridable Sub SetAddress()
            ' Every text setter follows this pattern: a value present in the record is formatted
            ' by the record and HTML-encoded; otherwise the column formats its own default value.
            ' A result that is empty or only whitespace becomes "&nbsp;" so the cell never renders
            ' empty.
            If Not DataSource Is Nothing AndAlso DataSource.AddressSpecified Then
                ' DataSource.Format applies the column's display format to the record's value
                ' before encoding.
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.Address)
                ' The record value is HTML-encoded because a Literal writes its text straight into
                ' the page. The &nbsp; below is set after encoding, so it renders as a space
                ' rather than as literal text.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.Address.Text = formattedValue
            Else
                ' This branch also runs when DataSource is Nothing, so a row still shows the
                ' column defaults.
                Me.Address.Text = BaseApplicationsTable.Address.Format(BaseApplicationsTable.Address.DefaultValue)
            End If
            ' Trim makes a whitespace-only value count as blank. For example, "   " is replaced by
            ' "&nbsp;", while " 12 Main St " keeps its spaces.
            If Me.Address.Text Is Nothing OrElse Me.Address.Text.Trim = "" Then Me.Address.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the AvaliableToStart column and Literal.
        ''' </summary>
        Public Overridable Sub SetAvaliableToStart()
            If Not DataSource Is Nothing AndAlso DataSource.AvaliableToStartSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.AvaliableToStart)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.AvaliableToStart.Text = formattedValue
            Else
                ' With no value in the record, the column's default value is shown, formatted by
                ' the column.
                Me.AvaliableToStart.Text = BaseApplicationsTable.AvaliableToStart.Format(BaseApplicationsTable.AvaliableToStart.DefaultValue)
            End If
            If Me.AvaliableToStart.Text Is Nothing OrElse Me.AvaliableToStart.Text.Trim = "" Then Me.AvaliableToStart.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the City column and Literal.
        ''' </summary>
        Public Overridable Sub SetCity()
            If Not DataSource Is Nothing AndAlso DataSource.CitySpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.City)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.City.Text = formattedValue
            Else
                Me.City.Text = BaseApplicationsTable.City.Format(BaseApplicationsTable.City.DefaultValue)
            End If
            If Me.City.Text Is Nothing OrElse Me.City.Text.Trim = "" Then Me.City.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the EmailAddress column. The address is shown as
        ''' encoded text, not as a link.
        ''' </summary>
        Public Overridable Sub SetEmailAddress()
            If Not DataSource Is Nothing AndAlso DataSource.EmailAddressSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.EmailAddress)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.EmailAddress.Text = formattedValue
            Else
                Me.EmailAddress.Text = BaseApplicationsTable.EmailAddress.Format(BaseApplicationsTable.EmailAddress.DefaultValue)
            End If
            If Me.EmailAddress.Text Is Nothing OrElse Me.EmailAddress.Text.Trim = "" Then Me.EmailAddress.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the FirstName column and Literal.
        ''' </summary>
        Public Overridable Sub SetFirstName()
            If Not DataSource Is Nothing AndAlso DataSource.FirstNameSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.FirstName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.FirstName.Text = formattedValue
            Else
                Me.FirstName.Text = BaseApplicationsTable.FirstName.Format(BaseApplicationsTable.FirstName.DefaultValue)
            End If
            If Me.FirstName.Text Is Nothing OrElse Me.FirstName.Text.Trim = "" Then Me.FirstName.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the HomePhone column and Literal.
        ''' </summary>
        Public Overridable Sub SetHomePhone()
            If Not DataSource Is Nothing AndAlso DataSource.HomePhoneSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.HomePhone)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.HomePhone.Text = formattedValue
            Else
                Me.HomePhone.Text = BaseApplicationsTable.HomePhone.Format(BaseApplicationsTable.HomePhone.DefaultValue)
            End If
            If Me.HomePhone.Text Is Nothing OrElse Me.HomePhone.Text.Trim = "" Then Me.HomePhone.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the LastName column and Literal.
        ''' </summary>
        Public Overridable Sub SetLastName()
            If Not DataSource Is Nothing AndAlso DataSource.LastNameSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.LastName)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.LastName.Text = formattedValue
            Else
                Me.LastName.Text = BaseApplicationsTable.LastName.Format(BaseApplicationsTable.LastName.DefaultValue)
            End If
            If Me.LastName.Text Is Nothing OrElse Me.LastName.Text.Trim = "" Then Me.LastName.Text = "&nbsp;"

        End Sub

        Public Overridable Sub SetPhoto()
            ' Setup the image control to show or not depending if there is an image uploaded or not
            If Not DataSource Is Nothing AndAlso DataSource.PhotoSpecified Then
                ' Set the mouse events to display the popup window
                Photo.Attributes.Add("onclick", "gPersist=true;")

                ' Moving the pointer off the thumbnail calls the page script's popup-close
                ' function. The onclick above sets a page-script flag before that can happen.
                Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' The column name is HTML-encoded here and becomes the popup's title argument in
                ' the onmouseover script below.
                Dim photoColumnName As String = HttpUtility.HtmlEncode(BaseApplicationsTable.Photo.Name)
                If HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") = False Then
                    photoColumnName = HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
                End If

                ' The image request is written as text inside the delayRolloverPopup argument, so
                ' its inner quotes are escaped with backslashes. The table name, the URL-encoded
                ' record id and the column name are each encrypted by the page before they reach
                ' the browser, and the close-button caption comes from the resources.
                Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Me.Page.Encrypt("Applications",  True) & "\"", \""" & Me.Page.Encrypt(HttpUtility.UrlEncode(Me.DataSource.GetID.ToString),  True) & "\"", \""" & Me.Page.Encrypt("Photo",  True) & "\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(photoColumnName.Substring(0, photoColumnName.Length)) & "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")

                ' Use the helper method that is defined based on the column type to setup
                ' The properties required to display the image
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(BaseApplicationsTable.Photo, Me.Page.Encrypt("Applications",  True), Me.Page.Encrypt("Photo",  True), Me.Page.Encrypt(Me.DataSource.GetID.ToXmlString,  True), 100)

                ' Set visible if a photo exist
                Me.Photo.Visible = True

            Else
                ' Hide the photo if none exists
                Me.Photo.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the SSN column. The formatted value is written to
        ''' the page in full.
        ''' </summary>
        Public Overridable Sub SetSSN()
            If Not DataSource Is Nothing AndAlso DataSource.SSNSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.SSN)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.SSN.Text = formattedValue
            Else
                Me.SSN.Text = BaseApplicationsTable.SSN.Format(BaseApplicationsTable.SSN.DefaultValue)
            End If
            If Me.SSN.Text Is Nothing OrElse Me.SSN.Text.Trim = "" Then Me.SSN.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the State column and Literal.
        ''' </summary>
        Public Overridable Sub SetState()
            If Not DataSource Is Nothing AndAlso DataSource.StateSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.State)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.State.Text = formattedValue
            Else
                Me.State.Text = BaseApplicationsTable.State.Format(BaseApplicationsTable.State.DefaultValue)
            End If
            If Me.State.Text Is Nothing OrElse Me.State.Text.Trim = "" Then Me.State.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the WorkPhone column and Literal.
        ''' </summary>
        Public Overridable Sub SetWorkPhone()
            If Not DataSource Is Nothing AndAlso DataSource.WorkPhoneSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.WorkPhone)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.WorkPhone.Text = formattedValue
            Else
                Me.WorkPhone.Text = BaseApplicationsTable.WorkPhone.Format(BaseApplicationsTable.WorkPhone.DefaultValue)
            End If
            If Me.WorkPhone.Text Is Nothing OrElse Me.WorkPhone.Text.Trim = "" Then Me.WorkPhone.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Same pattern as SetAddress, applied to the ZIP column and Literal.
        ''' </summary>
        Public Overridable Sub SetZIP()
            If Not DataSource Is Nothing AndAlso DataSource.ZIPSpecified Then
                Dim formattedValue As String = DataSource.Format(BaseApplicationsTable.ZIP)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                Me.ZIP.Text = formattedValue
            Else
                Me.ZIP.Text = BaseApplicationsTable.ZIP.Format(BaseApplicationsTable.ZIP.DefaultValue)
            End If
            If Me.ZIP.Text Is Nothing OrElse Me.ZIP.Text.Trim = "" Then Me.ZIP.Text = "&nbsp;"

        End Sub

        ''' <summary>
        ''' Empty label hooks from here to SetZIPLabel. DataBind calls each one right after the
        ''' matching value setter.
        ''' </summary>
        Public Overridable Sub SetAddressLabel()
        End Sub

        Public Overridable Sub SetAvaliableToStartLabel()
        End Sub

        Public Overridable Sub SetCityLabel()
        End Sub

        Public Overridable Sub SetEmailAddressLabel()
        End Sub

        Public Overridable Sub SetFirstNameLabel()
        End Sub

        Public Overridable Sub SetHomePhoneLabel()
        End Sub

        Public Overridable Sub SetLastNameLabel()
        End Sub

        Public Overridable Sub SetSSNLabel()
        End Sub

        Public Overridable Sub SetStateLabel()
        End Sub

        Public Overridable Sub SetWorkPhoneLabel()
        End Sub

        Public Overridable Sub SetZIPLabel()
        End Sub

        ''' <summary>
        ''' Every other EvaluateFormula overload ends here. It reuses the evaluator it is given or
        ''' creates one, loads the variables, picks a record, evaluates, and then formats. A Nothing
        ''' result becomes "".
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Clearing first keeps variables from an earlier call on a reused evaluator out of
            ' this evaluation.
            e.Variables.Clear()

            If Not variables Is Nothing Then
                Dim pairEnum As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator
                While pairEnum.MoveNext
                    ' Variables was just cleared and the source dictionary's keys are unique, so
                    ' no key is added twice in this loop.
                    e.Variables.Add(pairEnum.Current.Key, pairEnum.Current.Value)
                End While
            End If

            ' When no record is passed, the formula is evaluated against this row's own record.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            ' Setting CallingControl to this row lets the evaluator reach the control that asked
            ' for the evaluation.
            e.CallingControl = Me
            Dim o As Object = e.Evaluate(formula)
            If o Is Nothing Then
                Return ""
            End If
            If Not String.IsNullOrEmpty(format) Then
                ' The format string is applied only when the formula does not format itself. For
                ' example, formula "=Salary" with format "C" goes through
                ' BaseFormulaUtilsGEN.Format, while "=Format(Salary, ""C"")" returns o.ToString.
                ' The IndexOf test is case-sensitive, so "format(" in lower case does not count as
                ' formatting.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(o, format)
                End If
            End If
            Return o.ToString
        End Function 'EvaluateFormula

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            ' Passes Nothing for the evaluator, so the main overload creates a new one.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
            ' Defaults includeDS to True and lets the main overload create the evaluator.
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Passes no format string, so the result is always the evaluated value's ToString.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Only this overload and the one taking includeDS with a record let the caller choose
        ''' includeDS; all the others pass True.
        ''' </summary>
        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function

        Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

        ''' <summary>
        ''' Empty hook that PreRender calls inside its transaction before deciding whether to
        ''' rebind.
        ''' </summary>
        Public Overridable Sub RegisterPostback()
        End Sub

        ''' <summary>
        ''' Reloads the record, sets its JobOpeningID from the parent job opening, runs Validate and
        ''' GetUIData, and saves only when some value changed. It sets DataChanged and ResetData on
        ''' this row even when nothing was saved, so the next PreRender rebinds it.
        ''' </summary>
        Public Overridable Sub SaveData()
            Me.LoadData()
            ' set the ForeignKey property
    Dim parentRecordControl as JobOpeningsRecordControl = CType( Me.Page.FindControlRecursively("JobOpeningsRecordControl"), JobOpeningsRecordControl)
            ' A parent found without a loaded record gets one chance to load it before the check
            ' below fails.
            If Not IsNothing(parentRecordControl) AndAlso IsNothing(parentRecordControl.DataSource) Then
                parentRecordControl.LoadData
            End If
            If IsNothing(parentRecordControl) OrElse IsNothing(parentRecordControl.DataSource) Then
                ' Throwing here stops SaveData before anything is written. The message text comes
                ' from the application's resources.
                Throw new Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            End If
            ' CType requires the parent's record to be a JobOpeningsRecord; any other type raises
            ' InvalidCastException.
            Me.DataSource.JobOpeningID = CType(parentRecordControl.DataSource,JobOpeningsRecord).ID0

            ' Validate runs before GetUIData. Both are empty here, so a derived class adding
            ' checks or field reads must fit this order.
            Me.Validate()
            Me.GetUIData()

            ' Unchanged records skip both the database write and the parent table's reload flags.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
                ' The enclosing ApplicationsTableControl is looked up by name. If none exists, the
                ' cast yields Nothing and setting DataChanged raises NullReferenceException, so
                ' the row must sit inside that table.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
            End If
            Me.DataChanged = True
            Me.ResetData = True
        End Sub

        ''' <summary>
        ''' Each Get hook is empty because every field is a read-only Literal. Unless a derived
        ''' class fills them, SaveData changes only JobOpeningID.
        ''' </summary>
        Public Overridable Sub GetUIData()
            Me.GetAddress()
            Me.GetAvaliableToStart()
            Me.GetCity()
            Me.GetEmailAddress()
            Me.GetFirstName()
            Me.GetHomePhone()
            Me.GetLastName()
            Me.GetSSN()
            Me.GetState()
            Me.GetWorkPhone()
            Me.GetZIP()
        End Sub

        Public Overridable Sub GetAddress()
        End Sub

        Public Overridable Sub GetAvaliableToStart()
        End Sub

        Public Overridable Sub GetCity()
        End Sub

        Public Overridable Sub GetEmailAddress()
        End Sub

        Public Overridable Sub GetFirstName()
        End Sub

        Public Overridable Sub GetHomePhone()
        End Sub

        Public Overridable Sub GetLastName()
        End Sub

        Public Overridable Sub GetSSN()
        End Sub

        Public Overridable Sub GetState()
        End Sub

        Public Overridable Sub GetWorkPhone()
        End Sub

        Public Overridable Sub GetZIP()
        End Sub

        ''' <summary>
        ''' Returns Nothing, meaning no row-level filter applies.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As WhereClause
            Dim isLookupFilter As Boolean = False
            Dim isUserFilter As Boolean = False

            Return Nothing
        End Function

        ''' <summary>
        ''' Empty hook that SaveData calls before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

        ''' <summary>
        ''' Deletes the stored record by the key DataBind saved, then flags the enclosing table to
        ''' reload. A row that never held a saved record returns without touching the database.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.IsNewRecord = True Then
                Return
            End If

            ' XmlToKey reverses the ToXmlString that DataBind stored in RecordUniqueId.
            Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            BaseApplicationsTable.DeleteRecord(pk)

            ' As in SaveData, this requires an ApplicationsTableControl ancestor; without one the
            ' property assignment raises NullReferenceException.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "ApplicationsTableControl"), ApplicationsTableControl).ResetData = True
        End Sub

        ''' <summary>
        ''' The rebind runs inside a database transaction. EndTransaction in Finally runs even when
        ''' loading fails. Any exception becomes a browser alert instead of an error page.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

            Try
                DbUtils.StartTransaction
                Me.RegisterPostback()
                ' Skipping the rebind when ErrorOnPage is set keeps the row as the user left it
                ' after a failed action. Otherwise the row reloads on a page refresh or when
                ' DataChanged or ResetData was set, for example after Delete or SaveData.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If

            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub

        ''' <summary>
        ''' Only calls the base version; this row has no filter controls of its own to save.
        ''' </summary>
        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

            ' Save filter controls to values to session.

        End Sub

        ''' <summary>
        ''' Only calls the base version; DataBind relies on it to drop saved control values before
        ''' rebinding.
        ''' </summary>
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()

            ' Clear filter controls values from the session.

        End Sub


        ''' <summary>
        ''' Restores IsNewRecord and CheckSum after the base state is loaded. A missing or blank
        ''' entry leaves the current value unchanged.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                ' Boolean.Parse accepts the "True" or "False" text that SaveViewState writes with
                ' ToString.
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If

        End Sub

        ''' <summary>
        ''' Both entries must be written before MyBase.SaveViewState runs, or they would be missing
        ''' from the state it returns for the next postback.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object

            ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

#End Region

#Region "Section 4: This region includes the methods for setting"

        ''' <summary>
        ''' Empty button hooks that DataBind calls after the field setters.
        ''' </summary>
        Public Overridable Sub SetDeleteRowButton()
        End Sub
        Public Overridable Sub SetEditRowButton()
        End Sub
#End Region

#Region "Section 5: This region includes the code for the action handlers"

        ''' <summary>
        ''' Runs only after the user accepts the confirm dialog added in Control_Load.
        ''' </summary>
        Public Overridable Sub DeleteRowButton_Click(sender As Object, args As ImageClickEventArgs)

            Try
                DbUtils.StartTransaction
                ' On a page refresh the delete is skipped, so re-posting the same request does not
                ' delete again, but the transaction is still committed.
                If Not Me.Page.IsPageRefresh Then
                    Me.Delete()
                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                ' On failure, the transaction is rolled back and ErrorOnPage is set, so
                ' Control_PreRender does not rebind the row, and the message is shown as an alert.
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try

        End Sub


        ''' <summary>
        ''' Builds the edit page URL with a {PK} placeholder, resolves it from this row's record,
        ''' and redirects. If resolving fails, an alert is shown and no redirect happens.
        ''' </summary>
        Public Overridable Sub EditRowButton_Click(sender As Object, args As ImageClickEventArgs)
            Dim url As String = "../Applications/Edit-Applications.aspx?Applications={PK}"
            ' Request returns Nothing for an absent parameter, and VB's "=" treats Nothing as
            ' equal to "", so an absent and an empty RedirectStyle both leave the URL unchanged.
            If Not Me.Page.Request("RedirectStyle") = "" Then
                url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
             Dim ajaxResponse As String = ""

            Try
                DbUtils.StartTransaction
                ' The row-level pass fills {PK} from this row's record with encryption on. The
                ' page's ModifyRedirectUrl then gets a second pass over the result.
                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)

             Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
             Finally
                DbUtils.EndTransaction
             End Try

             ' The redirect sits outside the Try, so the request-ending abort raised by
             ' Response.Redirect(url) is not caught and reported as an error.
             If shouldRedirect Then
                ' Set just before leaving the page so the page saves its controls to session
                ' before the redirect.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
              End If
        End Sub

#End Region

        ''' <summary>
        ''' Backed by a Hashtable created with each instance, so it is not Nothing unless a caller
        ''' assigns Nothing.
        ''' </summary>
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As New Hashtable
    

        ''' <summary>
        ''' Stored in view state under a fixed key, so the record key survives postbacks and
        ''' LoadData can refetch the same record.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseApplicationsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseApplicationsTableControlRow_Rec") = value
            End Set
        End Property

        ''' <summary>
        ''' Typed view over the base class's _DataSource. The getter's CType raises an exception if
        ''' that field holds a record of another type.
        ''' </summary>
        Public Property DataSource() As JobApplicationSystem.Business.ApplicationsRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.ApplicationsRecord)
            End Get
            Set(ByVal value As JobApplicationSystem.Business.ApplicationsRecord)
                Me._DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Kept in a plain field and carried across postbacks only by SaveViewState and
        ''' LoadViewState.
        ''' </summary>
        Private _checkSum As String

        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property


        ''' <summary>
        ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not put in view
        ''' state, so they reset on every request.
        ''' </summary>
        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        ' Holds the total page count
        Private _TotalPages As Integer

        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get

            Set(ByVal value As Integer)
                Me._PageIndex = value
            End Set
        End Property
        ' Holds the current page index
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

#Region "Helper Properties"
        
        ''' <summary>
        ''' Every helper property repeats the recursive search on each access, with no caching. Code
        ''' that touches one control many times may hold it in a local variable.
        ''' </summary>
        Public ReadOnly Property Address() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Address"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property AddressLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "AddressLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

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

        Public ReadOnly Property City() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "City"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property CityLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CityLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' An ImageButton, which is why the click handlers take ImageClickEventArgs.
        ''' </summary>
        Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

        Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property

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

        Public ReadOnly Property LastName() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastName"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property LastNameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "LastNameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        ''' <summary>
        ''' An Image rather than a Literal; SetPhoto sets its ImageUrl, script attributes and
        ''' Visible.
        ''' </summary>
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property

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

        Public ReadOnly Property State() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "State"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property StateLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "StateLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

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

        Public ReadOnly Property ZIP() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIP"), System.Web.UI.WebControls.Literal)
            End Get
        End Property

        Public ReadOnly Property ZIPLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ZIPLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property


#End Region

#Region "Helper Functions"
        
        ''' <summary>
        ''' Hands expression evaluation to the page, passing this row as the context object.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg as String, bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function 

        ''' <summary>
        ''' Unlike the three-argument overload, this one stays in the row and uses the row's own
        ''' EvaluateExpressions with the session choice.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg as String, bEncrypt As Boolean, includeSession as Boolean) As String
            Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function 

        ''' <summary>
        ''' Any error from GetRecord is swallowed. A missing record is fatal only when the URL has a
        ''' "{" placeholder: "Edit.aspx?Applications={PK}" then throws, while "Edit.aspx" is
        ''' evaluated with a Nothing record.
        ''' </summary>
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch 
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession as Boolean) As String
            Dim rec As JobApplicationSystem.Business.ApplicationsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch 
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' A True includeSession uses the overload that takes no session flag; a False one
            ' passes false explicitly.
            if includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, false)
            End If
        End Function

        ''' <summary>
        ''' Returns the loaded record when there is one, fetches by RecordUniqueId when only a key
        ''' is known, and returns Nothing when neither exists.
        ''' </summary>
        Public Overridable Function GetRecord() As JobApplicationSystem.Business.ApplicationsRecord

            If Not Me.DataSource Is Nothing Then
                Return Me.DataSource
            End If

            If Not Me.RecordUniqueId Is Nothing Then
                Return JobApplicationSystem.Business.BaseApplicationsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Return Nothing
        End Function
#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Shadows the base Page so this row can call application page members. The CType raises an
        ''' exception if the hosting page does not derive from BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property [Page]() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

    End Class


#End Region

  
End Namespace
