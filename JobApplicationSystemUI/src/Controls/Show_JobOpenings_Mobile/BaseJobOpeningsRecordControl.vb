#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses

Imports JobApplicationSystem.Data
Imports JobApplicationSystem.Business

Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions


#End Region


Namespace Controls.Show_JobOpenings_Mobile

''' <summary>
''' Displays one job-openings record read-only on a mobile page, with Cancel, Delete and Edit
''' buttons and a link to the record's department. LoadData picks the record either from the key
''' kept in view state or from the encrypted JobOpenings query-string value, which CreateWhereClause
''' turns into a filter. DataBind then HTML-encodes each field, adds word-break tags and writes it
''' into the matching Literal or LinkButton, each found by a recursive control search. PreRender
''' reruns LoadData and DataBind inside a database transaction whenever the page is refreshed or a
''' save or delete has set DataChanged or ResetData. The button handlers build redirect URLs whose
''' {…} tokens are filled from the current record through EvaluateExpressions, and the applications
''' table control on the same page is reset and saved along with this record.
''' </summary>
Public Class BaseJobOpeningsRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Exposes EvaluateFormula as a BaseClasses delegate, so code that only holds the delegate
        ''' can evaluate formulas in the context of this control.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' Backing store for PreviousUIData. Each control instance starts with its own empty table.
        ''' </summary>
        Private _PreviousUIData As New Hashtable()



#Region "Event Handlers"

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Puts a browser confirm dialog on the delete button. If the user cancels it, the
            ' handler returns false and no postback is sent, so DeleteButton_Click never runs. The
            ' confirmation text comes from the DeleteConfirmOneRecord resource and is placed
            ' inside double quotes in the script.
            DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")

            ' Handlers are attached on every Load because event subscriptions are not kept across
            ' requests. Postback click events are raised after Load, so the handlers are in place
            ' in time.
            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.EditButton.Click, AddressOf EditButton_Click

            ' The department value is shown as a LinkButton, so clicking it posts back to
            ' DepartmentID_Click, which redirects to that department's page.
            AddHandler Me.DepartmentID.Click, AddressOf DepartmentID_Click

        End Sub

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Picks the record for this request. A key already kept in view state wins. Otherwise the
        ''' key is taken from the URL through CreateWhereClause. When no record is found, DataSource
        ''' is set to an empty record and the record panel is hidden. SaveData and PreRender both
        ''' call this before they work with DataSource.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Load the data from the database into the DataSource object. 

            If Me.RecordUniqueId IsNot Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then

                ' Loads straight from the stored key and returns early. CreateWhereClause is never
                ' reached on this path, so later postbacks do not need the JobOpenings
                ' query-string parameter.
                Me.DataSource = BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
                Return

            End If

            ' Since this is a dependent table, we attempt to load the record
            ' based upon a foreign key from the master table.

            Dim wc As WhereClause = Me.CreateWhereClause()
            ' The panel is shown first and is hidden again below only if there is nothing to
            ' display. SaveData reads the same visibility to decide whether to skip saving.
            Dim recordPanel As Panel = CType(MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)

            If recordPanel IsNot Nothing Then
                recordPanel.Visible = True
            End If

            ' With no usable filter, a new blank JobOpeningsRecord keeps DataSource non-null for
            ' the Set methods, while the hidden panel keeps its empty fields out of view.
            If wc Is Nothing OrElse Not wc.RunQuery Then
                Me.DataSource = New JobApplicationSystem.Business.JobOpeningsRecord()

                If recordPanel IsNot Nothing Then
                    recordPanel.Visible = False
                End If
            Else
                ' Limit the number of records being retrieved for better performance.
                Dim recs As JobOpeningsRecord() = BaseJobOpeningsTable.GetRecords(wc, Nothing, 0, 2)
                ' GetRecords was asked for page 0 with a page size of 2, so at most two rows come
                ' back. Only the first one is used.
                If recs.Length = 0 Then
                    ' Clearing RunQuery records on the where clause that the query returned
                    ' nothing.
                    wc.RunQuery = False
                    If recordPanel IsNot Nothing Then
                        recordPanel.Visible = False
                    End If
                Else
                    ' The first match is fetched again through GetRecord by its XML key, the same
                    ' path the early-return branch uses.
                    Me.DataSource = BaseJobOpeningsTable.GetRecord(recs(0).GetID().ToXmlString(), True)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Fills every field from DataSource, then records whether the row already exists and keeps
        ''' its key in view state. It also prepares the child applications table. It runs from
        ''' PreRender after LoadData.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the record.
            MyBase.DataBind()

            ' Clears any control values held in session from an earlier visit, so they do not
            ' override the values bound from the record.
            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Without a record there is nothing to bind. IsNewRecord, RecordUniqueId and the
                ' child table are then left as they were.
                Return
            End If

            ' Call the Set methods for each controls on the panel
            Me.SetDepartmentID()
            Me.SetDepartmentIDLabel()
            Me.SetDescription()
            Me.SetDescriptionLabel()
            Me.SetExpirationDate()
            Me.SetExpirationDateLabel()
            Me.SetJobPosition()
            Me.SetJobPositionLabel()
            Me.SetOpenDate()
            Me.SetOpenDateLabel()
            Me.SetCancelButton()
            Me.SetDeleteButton()
            Me.SetEditButton()


            ' Set the IsNewRecord property to false to indicate that
            ' this record was retreived from the database and is not
            ' a new record.
            Me.IsNewRecord = True
            ' IsNewRecord stays True unless the record reports it already exists in the database.
            ' Delete checks this flag and does nothing for a new record.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
                If Me.DataSource.GetID() IsNot Nothing Then
                    ' Keeping the key here lets later postbacks reload the same row through the
                    ' first branch of LoadData, without the URL parameter.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

            ' Initialize ParentControl in Child DataGrids and Update Client side Table properties.
            Dim applicationstableControl As Show_JobOpenings_Mobile.ApplicationsTableControl
            ' This flag is never set to True in this method, so the reset below depends only on
            ' IsPageRefresh.
            Dim isInDesignStateFlag As Boolean = False

            'if Component is in Design state then 
            applicationstableControl = _
            CType(MiscUtils.FindControlRecursively(Me.Page, "ApplicationsTableControl"),  _
             Show_JobOpenings_Mobile.ApplicationsTableControl)
            ' The lookup searches the whole page, and the call assumes an ApplicationsTableControl
            ' is present. On a refresh the child table is reset, so it rebuilds from the reloaded
            ' parent record.
            If isInDesignStateFlag OrElse Me.Page.IsPageRefresh Then
                applicationstableControl.ResetControl()
            End If
            ' Registers the child table with the page under its control name.
            Me.Page.SetControl("ApplicationsTableControl")

        End Sub


        '  Populate the UI controls using the DataSource. 
        '  For each field, check to see if value is selected for display.  If it is
        '  then bind the field to the value as formatted by the Formatted* property
        '  of the DataSource object.
        '  This method is called by the DataBind method and by
        '  other methods in the base and subclass.

        Public Overridable Sub SetDepartmentID()
            ' Fills the department link. When the column is an expandable foreign key set to
            ' "display as", the related row's display text is shown instead of the raw ID.
            If (Not (Me.DataSource) Is Nothing) AndAlso (Me.DataSource.DepartmentIDSpecified) Then
                Dim formattedValue As String = ""
                ' Both this check and IsApplyDisplayAs must hold to use the display-as text.
                ' Otherwise the raw DepartmentID value is shown as text.
                Dim IsFK As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.DepartmentID)
                If IsFK AndAlso JobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                    ' GetDFKA looks up the display text for this foreign-key value. If it gives
                    ' Nothing, the column's own formatted value is used instead.
                    formattedValue = JobOpeningsTable.GetDFKA(Me.DataSource.DepartmentID.ToString(), JobOpeningsTable.DepartmentID, Nothing)
                    If formattedValue Is Nothing Then
                        formattedValue = Me.DataSource.Format(JobOpeningsTable.DepartmentID)
                    End If
                Else
                    formattedValue = Me.DataSource.DepartmentID.ToString()
                End If

                ' Encoding runs before the word-break insertion, so record text cannot add its own
                ' markup. The only tags in the result are the <wbr/> tags added here.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    ' After HtmlEncode the text holds no literal < or >, so this test always
                    ' passes for encoded values and the regex always runs.
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Appends <wbr/> after each HTML comment, tag run, entity, or run of 11
                        ' characters that are not spaces or markup, so long words can wrap on
                        ' narrow screens. For example, "ABCDEFGHIJKLMNOPQRSTUVWXYZ" becomes
                        ' "ABCDEFGHIJK<wbr/>LMNOPQRSTUV<wbr/>WXYZ", and "R&amp;D" gets a <wbr/>
                        ' after "&amp;".
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.DepartmentID.Text = formattedValue
                ' The tooltip strips the added <wbr/> tags and decodes the entities, so it shows
                ' plain text such as "Go to Sales".
                Me.DepartmentID.ToolTip = "Go to " & HttpUtility.HtmlDecode(Me.DepartmentID.Text.Replace("<wbr/>", ""))
            Else
                ' With no record or no value set, the column's default value is shown, formatted.
                ' Unlike the other fields, no &nbsp; fallback is applied afterwards.
                Me.DepartmentID.Text = JobOpeningsTable.DepartmentID.Format(JobOpeningsTable.DepartmentID.DefaultValue)
            End If
        End Sub


        ''' <summary>
        ''' Shows the description. Text of 32768 characters or more is converted to plain text and
        ''' then truncated with "...". Shorter text keeps its markup and is wrapped in a one-cell
        ''' table.
        ''' </summary>
        Public Overridable Sub SetDescription()
            If (Not (Me.DataSource) Is Nothing) AndAlso (Me.DataSource.DescriptionSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.Description)
                If Not (formattedValue Is Nothing) Then
                    Dim maxLength As Integer = Len(formattedValue)
                    ' For example, a 40,000-character description takes this path, while a
                    ' 500-character one goes to the table branch below. A length of exactly 32768
                    ' counts as long.
                    If maxLength >= 32768 Then
                        maxLength = 32768
                        formattedValue = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(formattedValue)
                        formattedValue = HttpUtility.HtmlEncode(formattedValue)
                        ' Word breaks are inserted after encoding, so the length cut below counts
                        ' the added <wbr/> tags as characters.
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                    If maxLength = 32768 Then
                        ' Keeps the first 32768 characters of the processed text and then adds
                        ' "...".
                        formattedValue = NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, Math.Min(maxLength, Len(formattedValue))))
                        formattedValue = formattedValue & "..."
                    Else
                        ' The short path leaves the stored markup unencoded. Its regex has no
                        ' entity alternative, so it only breaks after comments, tags, and
                        ' 11-character runs that are not whitespace or angle brackets.
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|[^<>\s]{11}", "$&<wbr/>")
                        ' A single-cell table with no border or padding holds the description as
                        ' one block.
                        formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0"">" &
                                        "<tr><td>" & formattedValue & "</td></tr></table>"
                    End If
                End If

                If Not IsNothing(formattedValue) Then
                    ' Text that went through the table branch contains both < and >, so this
                    ' second word-break pass is skipped for it.
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.Description.Text = formattedValue
            Else
                Me.Description.Text = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
            End If
            ' An empty cell is given a non-breaking space so the row keeps its height in the
            ' layout.
            If Me.Description.Text = Nothing OrElse Me.Description.Text.Trim = "" Then
                Me.Description.Text = "&nbsp;"
            End If
        End Sub


        ''' <summary>
        ''' Formats the expiration date with the column's own format, then applies the same
        ''' encoding, word-break and &amp;nbsp; rules as the other Literal fields.
        ''' </summary>
        Public Overridable Sub SetExpirationDate()
            If (Not (Me.DataSource) Is Nothing) AndAlso (Me.DataSource.ExpirationDateSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.ExpirationDate.Text = formattedValue
            Else
                Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
            End If
            If Me.ExpirationDate.Text = Nothing OrElse Me.ExpirationDate.Text.Trim = "" Then
                Me.ExpirationDate.Text = "&nbsp;"
            End If
        End Sub


        ''' <summary>
        ''' Follows the same display-as foreign-key logic as SetDepartmentID, but writes into a
        ''' plain Literal. It has no link or tooltip, and it uses the &amp;nbsp; fallback when the
        ''' text is empty.
        ''' </summary>
        Public Overridable Sub SetJobPosition()
            If (Not (Me.DataSource) Is Nothing) AndAlso (Me.DataSource.JobPositionSpecified) Then
                Dim formattedValue As String = ""
                Dim IsFK As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobOpeningsTable.JobPosition)
                If IsFK AndAlso JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                    formattedValue = JobOpeningsTable.GetDFKA(Me.DataSource.JobPosition.ToString(), JobOpeningsTable.JobPosition, Nothing)
                    If formattedValue Is Nothing Then
                        formattedValue = Me.DataSource.Format(JobOpeningsTable.JobPosition)
                    End If
                Else
                    formattedValue = Me.DataSource.JobPosition.ToString()
                End If

                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.JobPosition.Text = formattedValue
            Else
                Me.JobPosition.Text = JobOpeningsTable.JobPosition.Format(JobOpeningsTable.JobPosition.DefaultValue)
            End If
            If Me.JobPosition.Text = Nothing OrElse Me.JobPosition.Text.Trim = "" Then
                Me.JobPosition.Text = "&nbsp;"
            End If
        End Sub


        ''' <summary>
        ''' Same formatting path as SetExpirationDate, applied to the open date.
        ''' </summary>
        Public Overridable Sub SetOpenDate()
            If (Not (Me.DataSource) Is Nothing) AndAlso (Me.DataSource.OpenDateSpecified) Then
                Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        formattedValue = Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                Me.OpenDate.Text = formattedValue
            Else
                Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
            End If
            If Me.OpenDate.Text = Nothing OrElse Me.OpenDate.Text.Trim = "" Then
                Me.OpenDate.Text = "&nbsp;"
            End If
        End Sub

        ''' <summary>
        ''' Hook for label customization. It does nothing here, and DataBind calls it for each field
        ''' label so a subclass can override it.
        ''' </summary>
        Public Overridable Sub SetDepartmentIDLabel()

        End Sub


        Public Overridable Sub SetDescriptionLabel()

        End Sub


        Public Overridable Sub SetExpirationDateLabel()

        End Sub


        Public Overridable Sub SetJobPositionLabel()

        End Sub


        Public Overridable Sub SetOpenDateLabel()

        End Sub


        '  Resets the controls on the form to remove any user data
        '  and resets the formatting.

        Public Overridable Sub ResetControl()

        End Sub


#End Region

#Region "Evaluate Formulas"

        ''' <summary>
        ''' Evaluates a formula against a record. The caller may pass an evaluator to reuse; its
        ''' variables are always cleared first, so values from an earlier call never leak into this
        ''' one.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' Clearing first and then copying each entry keeps only the variables passed in this
            ' call. A Nothing dictionary leaves the evaluator with no variables.
            e.Variables.Clear()
            If variables Is Nothing = False Then
                Dim renum As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While renum.MoveNext()
                    e.Variables.Add(renum.Current.Key, renum.Current.Value)
                End While
            End If
            ' Without an explicit record, the formula sees this control's DataSource.
            ' CallingControl also gives the evaluator access to this control.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim result As Object = e.Evaluate(formula)
            If result Is Nothing Then
                Return ""
            ElseIf String.IsNullOrEmpty(format) = False AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return BaseFormulaUtilsGEN.Format(result, format)
            Else
                Return result.ToString()
            End If
        End Function

        ''' <summary>
        ''' The shorter overloads fill in defaults: includeDS True and no evaluator, so a new
        ''' FormulaEvaluator is created unless one is passed.
        ''' </summary>
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
        Public Overridable Overloads Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function

#End Region

#Region "Save Data"

        ''' <summary>
        ''' Hook that does nothing here. PreRender calls it inside the transaction on every request,
        ''' before any reload.
        ''' </summary>
        Public Overridable Sub RegisterPostback()

        End Sub


        '  Save the data into the DataSource.
        '  This routine retrieves the data from the User Interface,
        '  and calls the GetUIData, which should be overriden in 
        '  subclass to provide the methods to save the data.

        Public Overridable Sub SaveData()
            ' Reloads first so DataSource reflects the stored record before user input is applied.
            ' If the record panel ends up hidden, meaning no record was found, nothing is saved.
            Me.LoadData()
            Dim recordPanel As Panel

            recordPanel = CType(MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"), Panel)
            If Not (IsNothing(recordPanel)) AndAlso Not (recordPanel.Visible) Then
                Return
            End If
            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' Check for Validation server-side
            Me.Validate()

            ' Save the data entered and return primary key
            Me.GetUIData()

            ' Saving only changed records avoids a database write when the read-only view
            ' collected no edits.
            If Me.DataSource.IsAnyValueChanged Then
                Me.DataSource.Save()
            End If

            ' Let's make sure that we mark the DataChanged flag to 
            ' true so that the changes are reflected at the Database 
            Me.DataChanged = True
            ' Reset the skip loading data flag so that data will be reloaded 
            ' in the format currently stored in the database 
            Me.ResetData = True

            ' The child applications table is saved after the parent record. The call assumes that
            ' control is present on the page.
            Dim applicationstableControl As Show_JobOpenings_Mobile.ApplicationsTableControl = CType(MiscUtils.FindControlRecursively(Me.Page, _
             "ApplicationsTableControl"), Show_JobOpenings_Mobile.ApplicationsTableControl)
            applicationstableControl.SaveData()

        End Sub

        ' Get data entered by the user.

        Public Overridable Sub GetUIData()
            ' Calls each Get hook in turn. They do nothing in this class, so unless a subclass
            ' overrides them, DataSource is not changed and Save is skipped.
            Me.GetDepartmentID()
            Me.GetDescription()
            Me.GetExpirationDate()
            Me.GetJobPosition()
            Me.GetOpenDate()

        End Sub


        ''' <summary>
        ''' Overridable hooks that copy a field from the UI into DataSource. They are empty because
        ''' every field is displayed read-only here.
        ''' </summary>
        Public Overridable Sub GetDepartmentID()

        End Sub

        Public Overridable Sub GetDescription()

        End Sub

        Public Overridable Sub GetExpirationDate()

        End Sub

        Public Overridable Sub GetJobPosition()

        End Sub

        Public Overridable Sub GetOpenDate()

        End Sub


#End Region

#Region "Create Where Clause"


        '  Create a where clause for the DataSource object.
        '  This methods creates a where clause based upon this user
        '  interface control.
        '  Return value: a Where object filtering based upon the fields in the user interface

        Public Overridable Function CreateWhereClause() As WhereClause
            ' Remove the current filters
            JobOpeningsTable.Instance.InnerFilter = Nothing

            ' Builds a filter on the ID0 key column from the URL. Clearing the table's InnerFilter
            ' first means no earlier filter is combined into the query.
            Dim wc As WhereClause = New WhereClause()
            ' Get the Key. If key is available then convert to Key. 
            ' Create the Where Clause from the key

            Dim pkValue As String
            ' The key arrives encrypted in the JobOpenings query-string parameter and is decrypted
            ' through the page.
            pkValue = Me.Page.Decrypt(Me.Page.Request.QueryString("JobOpenings"))
            If (pkValue Is Nothing OrElse pkValue.Trim = "") Then
                ' A missing or blank key throws. LoadData does not catch this, so on first load
                ' the exception reaches PreRender, which shows it as an alert.
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "JobOpenings"))
            End If
            ' The decrypted key is kept in session under a page-specific name.
            HttpContext.Current.Session("QueryString in Show-JobOpenings-Mobile") = pkValue
            ' The key can be an XML key document or a plain value. For an XML key, the ID0 column
            ' value is taken out of it before filtering.
            If KeyValue.IsXmlKey(pkValue) Then
                ' Parse the key
                Dim k As KeyValue = KeyValue.XmlToKey(pkValue)
                wc.iAND(JobApplicationSystem.Business.BaseJobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, k.GetColumnValueString(JobApplicationSystem.Business.BaseJobOpeningsTable.ID0))
            Else
                ' A plain key string is compared directly with ID0.
                wc.iAND(JobApplicationSystem.Business.BaseJobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue)
            End If

            Return wc
        End Function


        ''' <summary>
        ''' Search overload. It clears the table's inner filter and returns a where clause with no
        ''' conditions, so any search through it matches every row.
        ''' </summary>
        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause

            ' Remove the current filters
            JobOpeningsTable.Instance.InnerFilter = Nothing

            Dim wc As WhereClause = New WhereClause()

            Dim filterUrl As String
            Dim wordMatch As Boolean = False
            Dim containsMatch As Boolean = False

            filterUrl = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
                Return wc
        End Function

        ''' <param name="prefixText">This is the argument that is being searched for, whether in the middle of a string, at the beginning, etc.</param> 
        ''' <param name="resultItem">This is the item where the prefixText is being searched for. It is the superstring.</param> 
        ''' <param name="columnLength">This is the length of the display column on the HTML page. It is less than or equal to the length of the database column.</param> 
        ''' <param name="AutoTypeAheadDisplayFoundText">This determines where in a string after we find the argument (prefixText)</param>
        ''' <param name="autoTypeAheadSearch">Determines whether we are searching by words beginning with prefixText or substrings anywhere within the superstring</param>
        ''' <param name="AutoTypeAheadWordSeparators">Additional words can be added to this string to alter what we consider the beginning of words. For example, if a comma is put into this string,
        ''' then if the user types in a comma followed immediately by the prefixText (although what the user types in as prefixText does not include the comma) we will still consider that a word beginning.</param>
        ''' <param name="resultList">The list of the resulting substrings found in the superstrings to be added as suggestions to the user.</param> 
        ''' <returns>Returns a boolean value. true if the substring is added to the resultList and false if it is not.</returns>
        ''' <remarks>Takes a resultItem (a string) and turns it into a substring to be added to the resultList</remarks>
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
    ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
    ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
    ByVal resultList As ArrayList) As Boolean
            ' Same as the full overload with stripHTML False, so the prefix and item are matched
            ' as given.
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
        End Function

        ''' <summary>
        ''' Cuts a display-length excerpt around the matched prefix from resultItem and adds it to
        ''' resultList when it is new. It returns True only when something was added.
        ''' autoTypeAheadSearch chooses where a match may start, and AutoTypeAheadDisplayFoundText
        ''' chooses which part of the item is shown.
        ''' </summary>
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, _
ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, _
ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, _
ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            ' strip any HTML from phone and email
            If stripHTML Then
                ' Stripping HTML from both sides means tags in stored values neither block nor
                ' fake a match.
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' Index is where the prefixText begins in the resultItem
            Dim index As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))

            ' The match position is found case-insensitively using the current culture, so "dev"
            ' finds "Dev". It is -1 when the prefix is absent.
            Dim result As String = ""
            Dim regularExpressionFound As Boolean = False
            Dim sqlResultsFound As Boolean = False

            ' In word-start mode, a match not already at position 0 must follow one of the
            ' separators. AutoTypeAheadWordSeparators is used as a regex fragment and is not
            ' escaped.
            If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And index <> 0) Then
                ' With separators "[ ,]", prefix "dev" and item "Senior Developer", the plain
                ' index is 7. This regex matches " Dev" at 6, so index becomes 6 (the separator
                ' position) and the match counts as found.
                Dim regex1 As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If regex1.IsMatch(resultItem) Then
                    index = regex1.Match(resultItem).Index
                    regularExpressionFound = True
                End If

                ' When the match does not begin with a space, for example ",Dev" in "A,Dev", the
                ' \S* prefix extends the start back to the beginning of that non-space run. Here
                ' that gives index 0.
                If index >= 0 AndAlso resultItem.Chars(index).ToString <> " " Then
                    Dim regex2 As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If regex2.IsMatch(resultItem) Then
                        index = regex2.Match(resultItem).Index
                        regularExpressionFound = True
                    End If
                End If
            End If

            ' Only three cases pass: a match at position 0, a separator match, or anywhere mode.
            ' For example, word-start mode with "velop" in "Developer" finds neither regex, so the
            ' item is skipped and the method returns False.
            If index = 0 Or regularExpressionFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then

                If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then

                    ' In anywhere mode, the excerpt starts at the beginning of the word that
                    ' contains the match instead of in its middle.
                    Dim regex1 As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso regex1.IsMatch(resultItem) Then
                        index = regex1.Match(resultItem).Index
                        regularExpressionFound = True
                    End If

                    ' If the rest of the item fits in columnLength, it is shown from the match
                    ' onward. With index 6, a 16-character item and a column length of 20, the
                    ' result is " Developer", leading space included.
                    If Len(resultItem) - index <= columnLength Then

                        If index = 0 Then
                            result = resultItem
                        Else
                            result = resultItem.Substring(index)
                        End If
                    Else
                        ' Otherwise a columnLength-wide window starting at the match is cut to
                        ' whole words, moving forward.
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index, index + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                    ' Holds half the column length, for example 10 when columnLength is 20. It is
                    ' used to center the match in the window.
                    Dim quarterColLength As Integer = CInt(columnLength / 2)

                    If Len(resultItem) <= columnLength Then
                        result = resultItem
                    ElseIf (index + Len(prefixText) >= Len(resultItem) - 1 OrElse (Len(resultItem) - index) < quarterColLength) Then
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                    ElseIf index <= quarterColLength Then
                        ' A match within half a column of the start shows the first columnLength
                        ' characters.
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                    Else
                        ' Otherwise the window runs from half a column before the match. For
                        ' example, a match at 30 with columnLength 20 shows about characters 20 to
                        ' 40, trimmed to whole words at both ends.
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - quarterColLength, index - quarterColLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                    End If

                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                    Dim regex1 As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    ' Finds where the matched prefix ends, then the next whitespace after it, so
                    ' the excerpt ends with the whole matched word.
                    Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(index, 0), StringComparison.CurrentCultureIgnoreCase)
                    ' For "Senior Developer Lead", "dev" and index 7, the end is max(10, 8) = 10.
                    ' If the prefix is not found, the search starts one past index.
                    If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), index + 1) Else endOfMatch = index + 1
                    ' For the example above, the next whitespace from 10 is at 16. With no
                    ' whitespace left, the excerpt runs to the end of the item.
                    If regex1.IsMatch(resultItem, endOfMatch) Then
                        index = regex1.Match(resultItem, endOfMatch).Index
                    Else
                        index = resultItem.Length
                    End If

                    If index > Len(resultItem) Then
                        index = Len(resultItem)
                    End If

                    ' The excerpt ends at index. With columnLength 20, the example gives
                    ' Substring(0, 16) = "Senior Developer". A longer run keeps only the last
                    ' columnLength characters, cut to whole words backward.
                    If index <= columnLength Then
                        result = resultItem.Substring(0, index)
                    Else
                        result = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, index - columnLength, index, BaseClasses.Utils.StringUtils.Direction.Backward)
                    End If

                End If

                ' This procedure checks whether their are any carriage returns or line feeds
                ' if there are then subsequent text is cut-off. This control doesn't support 
                ' carriage returns and line feeds but if we did not remove them then these 
                ' characters will be visible in the list as small boxes
                ' Since each of the result items would have carriage returns or line feeds
                ' (or neither) around the same place, after some testing
                ' users would assume we don't allow return characters and thus will not
                ' try to enter them as part of their search string.

                Dim indexPrefixValue As Integer = result.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' The whole-word trimming can drop the prefix from the excerpt. Such an excerpt is
                ' rejected so no suggestion is offered without the typed text.
                If indexPrefixValue < 0 Then
                    Return False
                End If

                Dim foundCarriageReturn As Integer
                ' Both patterns match a CRLF or LF. The first scans rightward from the prefix, and
                ' the second scans leftward because it uses RightToLeft.
                Dim carriageReturn As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase)
                Dim foundLineFeed As Integer
                Dim lineFeed As New Regex("(" + vbCrLf + "|" + vbLf + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)

                foundCarriageReturn = -1
                ' Cuts the excerpt at the first line break after the prefix. For "Line one\nDev
                ' team\nmore" with the prefix at 9, the break at 17 leaves "Line one\nDev team".
                If carriageReturn.IsMatch(result, indexPrefixValue) = True Then
                    foundCarriageReturn = carriageReturn.Match(result, indexPrefixValue).Index
                End If

                If foundCarriageReturn > -1 Then
                    result = result.Substring(0, foundCarriageReturn)
                End If

                foundLineFeed = -1
                ' Scanning leftward from the prefix finds the nearest line break before it. In the
                ' example, that is the \n at 8.
                If lineFeed.IsMatch(result, indexPrefixValue) = True Then
                    foundLineFeed = lineFeed.Match(result, indexPrefixValue).Index
                End If

                If foundLineFeed > -1 Then
                    ' Drops everything up to and including that break, leaving only the line that
                    ' holds the prefix: "Dev team".
                    result = result.Substring(foundLineFeed + lineFeed.Match(result, indexPrefixValue).Length)
                End If

                ' END OF CARRAIGE RETURN / LINE FEED CHANGE

                If Not String.IsNullOrEmpty(result) AndAlso Not resultList.Contains(result) Then
                    ' Duplicates and empty excerpts are not added, so the list holds each
                    ' suggestion text once.
                    resultList.Add(result)
                    sqlResultsFound = True
                End If
            End If

            ' True only when this call added an entry. A rejected or duplicate excerpt returns
            ' False.
            Return sqlResultsFound

        End Function


#End Region


#Region "Methods"

        '  Validate the data on the page.
        '  If the page contain a customized or an ASP validator, this 
        '  routine will check for the validity.

        Public Overridable Sub Validate()

        End Sub


        '  Delete the data represented by this control from the database.

        Public Overridable Sub Delete()
            ' A record that DataBind did not mark as already existing has no stored key to delete,
            ' so nothing happens.
            If Me.IsNewRecord Then
                Return
            End If

            ' RecordUniqueId must hold the XML key written by DataBind. The delete targets that
            ' key, not the values currently shown.
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            JobApplicationSystem.Business.BaseJobOpeningsTable.DeleteRecord(pkValue)

        End Sub

#End Region

#Region "Control Events"

        ' Handler for the PreRender event of the control.
        ' Loads data if the page is refreshed or the data has changed.
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MyBase.PreRender

            ' Wraps the reload in a transaction. Any exception becomes a browser alert instead of
            ' an error page, and EndTransaction runs in every case.
            Try
                DbUtils.StartTransaction()
                Me.RegisterPostback()

                ' Reloading is skipped after an error on the page, so values from the failed
                ' request stay on screen. Otherwise the record is reloaded on a refresh or after a
                ' save or delete.
                If Not Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                End If
            Catch ex As Exception
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try

        End Sub

        Protected Overrides Sub SaveControlsToSession()
            MyBase.SaveControlsToSession()

        End Sub


        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
        End Sub


        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)

            ' IsNewRecord is kept in view state as the text "True" or "False" and parsed back
            ' here. A missing or blank value leaves the current flag unchanged.
            Dim isNewRecordValue As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecordValue IsNot Nothing AndAlso isNewRecordValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            ' CheckSum round-trips through view state the same way. A missing value keeps whatever
            ' CheckSum already holds.
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' Both values are written before the base SaveViewState runs, so they are included in
            ' the state it returns.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum

            Return MyBase.SaveViewState()
        End Function


#End Region

#Region "Control Methods"

        'To customize, override this method in JobOpeningsRecordControl.
        Public Overridable Sub SetCancelButton()

        End Sub


        'To customize, override this method in JobOpeningsRecordControl.
        Public Overridable Sub SetDeleteButton()

        End Sub


        'To customize, override this method in JobOpeningsRecordControl.
        Public Overridable Sub SetEditButton()

        End Sub


        ''' <summary>
        ''' Leaves the page. A popup request closes itself with script, and any other request goes
        ''' back to the previous page.
        ''' </summary>
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Dim shouldRedirect As Boolean = True
            Dim url As String = ""
            Try

                ' A non-empty target request value registers a closePopupPage() startup script,
                ' and no redirect happens.
                If Not (Me.Page.Request("target") = "") Then
                    shouldRedirect = False
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If
            Catch ex As Exception
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
            End Try


            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                ' ShouldSaveControlsToSession is set before RedirectBack, so the page can keep its
                ' control values in session for the return trip.
                Me.Page.RedirectBack()
            End If

        End Sub


        ''' <summary>
        ''' Deletes the record inside a transaction and commits it. Then it either registers a
        ''' script for a target control, when Target and related URL parameters are present, or
        ''' redirects back. Any failure rolls back and shows an alert.
        ''' </summary>
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)

            Dim shouldRedirect As Boolean = True
            Dim url As String = ""

            Try
                DbUtils.StartTransaction

                ' On a page refresh, the delete is skipped, so re-sending the same request does
                ' not delete again. The transaction is still committed.
                If Not Me.Page.IsPageRefresh Then
                    ' GetRecord throws when neither DataSource nor a stored key is available. That
                    ' exception and this one both end in the rollback below.
                    If Me.GetRecord Is Nothing Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                    End If
                    Me.Delete()
                    Me.DataChanged = True
                    Me.ResetData = True


                End If
                ' The commit comes before the redirect logic, so a failure while building the
                ' target script still reaches the catch and calls RollBackTransaction.
                Me.Page.CommitTransaction(sender)

                ' Code to Redirect to Target Page after Delete 
                Dim target As String = "", indexField As String = "", formula As String = "", dfka As String = ""
                Dim indexValue As String = "", formulaValue As String = "", dfkaValue As String = ""
                ' Target, IndexField, Formula and DFKA arrive encrypted in the URL and are
                ' decrypted only when present.
                If (Not String.IsNullOrEmpty(Me.Page.Request("Target"))) Then
                    target = Me.Page.GetDecryptedURLParameter("Target")
                End If
                If (Not String.IsNullOrEmpty(Me.Page.Request("IndexField"))) Then
                    indexField = Me.Page.GetDecryptedURLParameter("IndexField")
                End If
                If (Not String.IsNullOrEmpty(Me.Page.Request("Formula"))) Then
                    formula = Me.Page.GetDecryptedURLParameter("Formula")
                End If
                If (Not String.IsNullOrEmpty(Me.Page.Request("DFKA"))) Then
                    dfka = Me.Page.GetDecryptedURLParameter("DFKA")
                End If

                ' With both Target and IndexField, the script receives a key value and display
                ' text for the target. With only Target, it receives Nothing for both.
                If target <> "" AndAlso indexField <> "" Then

                    If Me IsNot Nothing AndAlso Me.DataSource IsNot Nothing  Then
                        ' IndexField and DFKA are looked up by any of the column's names in the
                        ' table definition, and the value is read from DataSource as text.
                        indexValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString()
                        If formula <> "" Then
                            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                            ' The record is registered as a formula variable under the table's
                            ' code name, so the formula can refer to it by that name.
                            variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
                            formulaValue = EvaluateFormula(formula, Me.DataSource, Nothing, variables)
                        ElseIf dfka = "" Then
                            formulaValue = indexValue
                        Else
                            formulaValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(dfka)).ToString()
                        End If

                    End If

                    If formulaValue Is Nothing Then
                        formulaValue = indexValue
                    End If

                    ' Registering the script replaces the redirect, so shouldRedirect is cleared.
                    Utils.MiscUtils.RegisterAddButtonScript(Me, target, indexValue, formulaValue)
                    shouldRedirect = False
                ElseIf target <> "" Then
                    MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                    shouldRedirect = False
                End If
                ' End of Redirect code 

            Catch ex As Exception
                ' Rolls back the delete when any step fails, and sets ErrorOnPage so PreRender
                ' does not reload over the error.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try


            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.RedirectBack()
            End If

        End Sub


        Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)


            ' {PK} is a token that ModifyRedirectUrl replaces with the current record's key.
            Dim url As String = "../JobOpenings/Edit-JobOpenings-Mobile.aspx?JobOpenings={PK}"

            ' RedirectStyle is carried over from the current request, so the edit page opens in
            ' the same style.
            If Not (Me.Page.Request("RedirectStyle") = "") Then
                url &= ("&RedirectStyle=" + Me.Page.Request("RedirectStyle"))
            End If

            Dim shouldRedirect As Boolean = True
            Dim errorStr As String = ""

            Try
                DbUtils.StartTransaction

                ' The control substitutes the tokens it knows first, then the page fills any
                ' remaining ones. The True argument asks for encrypted values. If a token cannot
                ' be filled, for example because no record is loaded, the exception cancels the
                ' redirect and is shown as an alert.
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)


            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try


            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If

        End Sub


        Public Overridable Sub DepartmentID_Click(ByVal sender As Object, ByVal args As EventArgs)


            ' The {JobOpeningsRecordControl:FK:DepartmentsJobOpenings} token is replaced with the
            ' value of the foreign key that links this job opening to its department.
            Dim url As String = "../Departments/Show-Departments-Mobile.aspx?Departments={JobOpeningsRecordControl:FK:DepartmentsJobOpenings}"

            If Not (Me.Page.Request("RedirectStyle") = "") Then
                url &= ("&RedirectStyle=" + Me.Page.Request("RedirectStyle"))
            End If

            Dim shouldRedirect As Boolean = True
            Dim errorStr As String = ""

            Try
                DbUtils.StartTransaction

                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)


            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try


            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If

        End Sub


#End Region

#Region "Properties"


        Public Overridable Property PreviousUIData() As Hashtable

            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property


        ''' <summary>
        ''' Kept in view state so the record key survives postbacks. LoadData, Delete and GetRecord
        ''' all depend on it.
        ''' </summary>
        Public Property RecordUniqueId() As String
            Get
                Return CType(Me.ViewState("BaseJobOpeningsRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseJobOpeningsRecordControl_Rec") = value
            End Set
        End Property


        ''' <summary>
        ''' Typed view of the base class's _DataSource field. The getter casts it to a
        ''' JobOpeningsRecord.
        ''' </summary>
        Public Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
            Get
                Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)

            End Get
            Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
                Me._DataSource = value
            End Set
        End Property


        Private _checkSum As String
        ''' <summary>
        ''' Held in a plain field, and round-tripped through view state by SaveViewState and
        ''' LoadViewState.
        ''' </summary>
        Public Overridable Property CheckSum() As String
            Get
                Return _checkSum
            End Get
            Set(ByVal value As String)
                _checkSum = value
            End Set
        End Property

        Private _TotalPages As Integer
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(ByVal value As Integer)
                _TotalPages = value
            End Set
        End Property


        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(ByVal value As Integer)
                _PageIndex = value
            End Set
        End Property


        Private _PageSize As Integer
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property

        Private _TotalRecords As Integer
        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords

            End Get
            Set(ByVal value As Integer)
                ' TotalPages is updated only while PageSize is positive. For example, 25 records
                ' with PageSize 10 give Ceiling(2.5) = 3 pages. With PageSize 0, TotalPages keeps
                ' its old value.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CInt(Math.Ceiling(value / Me.PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property


        Private _DisplayLastPage As Boolean
        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                _DisplayLastPage = Value
            End Set
        End Property

#End Region

#Region "Get Controls"

        ''' <summary>
        ''' Each of these properties searches the control tree recursively on every access and does
        ''' not cache the result, so repeated use repeats the search. A missing or wrongly typed
        ''' control causes the cast to fail or return Nothing.
        ''' </summary>
        Public ReadOnly Property CancelButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"),  _
                ImageButton)
            End Get
        End Property

        Public ReadOnly Property DeleteButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton"),  _
                ImageButton)
            End Get
        End Property

        Public ReadOnly Property DepartmentID() As LinkButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DepartmentID"),  _
                LinkButton)
            End Get
        End Property

        Public ReadOnly Property DepartmentIDLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property Description() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Description"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property DescriptionLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DescriptionLabel"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property EditButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EditButton"),  _
                ImageButton)
            End Get
        End Property

        Public ReadOnly Property ExpirationDate() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ExpirationDate"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property ExpirationDateLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property JobPosition() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "JobPosition"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property JobPositionLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "JobPositionLabel"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property OpenDate() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OpenDate"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property OpenDateLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "OpenDateLabel"),  _
                Literal)
            End Get
        End Property

        Public ReadOnly Property Title() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"),  _
                Literal)
            End Get
        End Property


#End Region

#Region "Helper Properties"

        ''' <summary>
        ''' Shadows Page with the application page type, so members such as GetResourceValue,
        ''' Decrypt and IsPageRefresh can be called without a cast.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property

#End Region

#Region " Button Click Functions "

        ''' <summary>
        ''' Token substitution is delegated to the page, with this control passed as the source for
        ''' record-based tokens.
        ''' </summary>
        Public Overrides Overloads Function ModifyRedirectUrl(url as String, arg as String, bEncrypt as Boolean) As String

            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)

        End Function
        Public Overrides Overloads Function ModifyRedirectUrl(url as String, arg as String, bEncrypt as Boolean, includeSession As Boolean) As String

            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)

        End Function


        ' This region contains the data to be passed to top level page from this control  
        ' for the Passing Data between pages feature. 

        ' This section contains the EvaluateExpressions which forms the part 
        ' of the Pass Data between pages feature. 
        
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt as Boolean) As String

            Dim currentRec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing

            Try
                currentRec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' Now evaluate the expressions that may exist in the URL.
            If currentRec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' A failure in GetRecord is ignored above. It only becomes an error here, when the
                ' URL actually contains a { token that needs a record. A URL without tokens goes
                ' through with a Nothing record.
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, currentRec, bEncrypt )

        End Function
        
        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String

            Dim currentRec As JobApplicationSystem.Business.JobOpeningsRecord = Nothing

            Try
                currentRec = Me.GetRecord()
            Catch ex As Exception
            End Try
            ' Now evaluate the expressions that may exist in the URL.
            If currentRec Is Nothing AndAlso url.IndexOf("{") >= 0 Then 
                Throw new Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, the overload that takes an extra False is used.
            ' Otherwise the shorter overload is used.
            If includeSession Then
              Return EvaluateExpressions(url, arg, currentRec, bEncrypt)
            Else
              Return EvaluateExpressions(url, arg, currentRec, bEncrypt, False)
            End If

        End Function

        ''' <summary>
        ''' Returns the loaded DataSource when present. Otherwise it fetches the record by its
        ''' stored key, and with neither it throws the RetrieveRec error.
        ''' </summary>
        Public Overridable Function GetRecord() As JobApplicationSystem.Business.JobOpeningsRecord

            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If

            If Me.RecordUniqueId IsNot Nothing Then
                Return JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            Throw new Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))

        End Function

#End Region

End Class

End Namespace
