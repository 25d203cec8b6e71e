' Shows one department record as a row of a grouped departments table and drives a nested
' positions table inside that row. A request reaches the data through PreRender, which calls
' LoadData and then DataBind inside a database transaction, but only when the page is refreshed or
' the row is flagged as changed or reset. LoadData fetches the record by the key kept in view
' state, DataBind fills the name and photo, stores the key again, and binds the positions table
' last. The row buttons delete the record, redirect to an edit page with the key substituted into
' the URL, or toggle the detail panel of the clicked row. SaveData writes changes, flags the
' parent table control to rebind, and then saves the nested positions table.
Imports System.Collections.Generic
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

Namespace Controls.Group_By_Departments_Table
Public Class BaseDepartmentsTableControlRow
        Inherits JobApplicationSystem.UI.BaseApplicationRecordControl
        ''' <summary>
        ''' Bound with AddressOf to the EvaluateFormula overload that matches the delegate's
        ''' signature, so code holding the delegate evaluates formulas in this row's context.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' Backing store for PreviousUIData; it starts as an empty table rather than Nothing.
        ''' </summary>
        Private _PreviousUIData As New Hashtable()
        Private _checkSum As String
        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _DisplayLastPage As Boolean

#Region "Event Handlers"
        
        Protected Overridable Sub Control_Init(sender As Object, e As EventArgs) Handles Me.Init
            
        End Sub

        Protected Overridable Sub Control_Load(sender As Object, e As EventArgs) Handles Me.Load
            ' The client handler returns the result of confirm(), so choosing Cancel stops the
            ' postback and Delete is never reached.
            DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")
            ' The Click handlers are attached on every Load because event wiring added in code is
            ' not kept across postbacks.
            AddHandler Me.DeleteRowButton.Click, AddressOf DeleteRowButton_Click
            AddHandler Me.EditRowButton.Click, AddressOf EditRowButton_Click
            AddHandler Me.ExpandRowButton.Click, AddressOf ExpandRowButton_Click
        End Sub
        
        ''' <summary>
        ''' A non-blank key from view state reloads the stored record. Otherwise a fresh
        ''' DepartmentsRecord is used, whose IsCreated is false, so DataBind leaves IsNewRecord set
        ''' to True.
        ''' </summary>
        Public Overridable Sub LoadData()
            If (RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim() <> "") Then
                DataSource = BaseDepartmentsTable.GetRecord(RecordUniqueId, True)
                Return
            End If

            DataSource = New DepartmentsRecord()
        End Sub
        
        ''' <summary>
        ''' The order matters: base binding and session cleanup come first, and a missing record
        ''' stops before any control is touched. The fields are set next, then the new-record flag
        ''' and key are settled, and the nested table is bound last.
        ''' </summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            ClearControlsFromSession()
            If (DataSource Is Nothing) Then
                Return
            End If
        
            ' Set the data values into the columns of the current record.
            SetDepartmentsTabContainer()
            SetName()
            SetNameLabel()
            SetPhoto()

            SetDeleteRowButton()
            SetEditRowButton()
            SetExpandRowButton()
            ' The row is assumed to be new until the record reports that it already exists in
            ' storage.
            IsNewRecord = True
        
            If (DataSource.IsCreated) Then
                IsNewRecord = False
            
                If (DataSource.GetID() IsNot Nothing) Then
                    ' The key is kept in its XML form, which is the form KeyValue.XmlToKey in
                    ' Delete and the lookup in LoadData expect on later postbacks.
                    RecordUniqueId = DataSource.GetID().ToXmlString()
                End If
            End If
            
            ' The nested table is bound only after this row's record and key are in place.
            SetPositionsTableControl
        End Sub
        
        ''' <summary>
        ''' A Literal renders its text raw, so the stored name is HTML-encoded first. For example,
        ''' "R&amp;D" is written as "R&amp;amp;D". An unset name falls back to the column's
        ''' formatted default value.
        ''' </summary>
        Public Overridable Sub SetName()
        
            If (Not DataSource Is Nothing) AndAlso (DataSource.NameSpecified) Then
                Dim formattedValue As String = DataSource.Format(BaseDepartmentsTable.Name)
                formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
        
                Name.Text = formattedValue
            Else
                Name.Text = BaseDepartmentsTable.Name.Format(BaseDepartmentsTable.Name.DefaultValue)
            End If
        
            ' A blank cell would collapse in the table, so a non-breaking space keeps it visible.
            If (Name.Text Is Nothing OrElse Name.Text.Trim() = "") Then
                Name.Text = "&nbsp;"
            End If
        
        End Sub
        ''' <summary>
        ''' The thumbnail is hidden when the record has no photo. Otherwise hovering schedules a
        ''' popup, clicking keeps it open, and leaving closes it.
        ''' </summary>
        Public Overridable Sub SetPhoto()
            If Not (DataSource Is Nothing) AndAlso (DataSource.PhotoSpecified) Then
                Photo.Attributes.Add("onclick", "gPersist=true;")
                Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' This is the text the popup shows when there is no image; it defaults to the
                ' encoded column name.
                Dim nullDisplay As String = System.Web.HttpUtility.HtmlEncode(BaseDepartmentsTable.Photo.Name)
                If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                    nullDisplay = System.Web.HttpUtility.HtmlEncode( Page.GetResourceValue("%ISD_DEFAULT%") )
                End If
                ' On hover the script saves the mouse position and, after a delay of 500, calls
                ' PageMethods.GetImage. The table name, the URL-encoded record ID and the field
                ' name are each encrypted before being embedded, along with the fallback text and
                ' the localized Close caption.
                Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Departments", True) & "\"", \""" & Page.Encrypt(System.Web.HttpUtility.UrlEncode(DataSource.GetID.ToString()), True) & "\"", \""" & Page.Encrypt("Photo", True) & "\"", \""" & NetUtils.EncodeStringForHtmlDisplay(nullDisplay.Substring(0, nullDisplay.Length)) & "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                ' The image URL carries the encrypted table name, field name and key XML, so the
                ' image handler can locate this record's photo.
                Photo.ImageUrl = DataSource.FormatImageUrl(BaseDepartmentsTable.Photo, Page.Encrypt("Departments", True), Page.Encrypt("Photo", True), Page.Encrypt(DataSource.GetID.ToXmlString(), True), 100)
                Photo.Visible = True

            Else
                Photo.Visible = False
            End If

        End Sub
        
        Public Overridable Sub SetNameLabel()
        
        End Sub
        
        ''' <summary>
        ''' The TabVisible URL parameter is compared without regard to case. "true" shows the tab
        ''' container and "false" hides it; any other value, including a missing parameter, leaves
        ''' the visibility set in the markup.
        ''' </summary>
        Public Overridable Sub SetDepartmentsTabContainer()
        
        If (EvaluateFormula("URL(""TabVisible"")").ToLower() = "true") Then
			MiscUtils.FindControlRecursively(Me, "DepartmentsTabContainer").Visible = True 'TabVisible
		ElseIf (EvaluateFormula("URL(""TabVisible"")").ToLower() = "false") Then
			MiscUtils.FindControlRecursively(Me, "DepartmentsTabContainer").Visible = False 'TabVisible
		End If
        End Sub
        ''' <summary>
        ''' A hidden positions table is neither loaded nor bound. The cast to
        ''' BasePositionsTableControl reaches that class's DataBind.
        ''' </summary>
        Public Overridable Sub SetPositionsTableControl()
         
            If Me.PositionsTableControl.Visible Then
                Me.PositionsTableControl.LoadData()
				CType(PositionsTableControl, BasePositionsTableControl).DataBind()
            End If
        
        End Sub
        

#End Region

#Region "Helper Functions"
        
        ''' <summary>
        ''' An evaluator is created when the caller supplies none. Its variables are cleared first
        ''' so values from an earlier call on a reused evaluator do not carry over. The record
        ''' defaults to this row's DataSource, and a Nothing result comes back as an empty string.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then
                e = New FormulaEvaluator(Nothing)
            End If
            
            e.Variables.Clear()
            If (Not variables Is Nothing) Then
                Dim varEnumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While (varEnumerator.MoveNext())
                    e.Variables.Add(varEnumerator.Current.Key, varEnumerator.Current.Value)
                End While
            End If
            
            If (dataSourceForEvaluate Is Nothing) Then
                e.DataSource = DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
        
            Dim result As Object = e.Evaluate(formula)
            If (result Is Nothing) Then
                Return ""
            End If
            
            ' The format is applied only when the formula does not already call Format(), which
            ' avoids formatting twice. For example, formula "Format(x, ...)" with format "c"
            ' returns result.ToString() unchanged.
            If (Not String.IsNullOrEmpty(format)) Then
                If (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                    Return BaseFormulaUtils.Format(result, format)
                End If
            End If
        
            Return result.ToString()
        End Function
        
        ''' <summary>
        ''' The shorter overloads all funnel into the six-argument form. They pass Nothing for any
        ''' omitted argument and True for includeDS unless the caller gives it.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function        

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function        

        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function        

        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function        

        Public Overridable Sub RegisterPostback()

        End Sub
        
        ''' <summary>
        ''' The record is reloaded from the key first, so validation and the UI values apply to the
        ''' stored copy rather than a stale one. It is saved only if a value actually changed, and
        ''' in that case the parent table is told to rebind.
        ''' </summary>
        Public Overridable Sub SaveData()
            LoadData()
            Validate()
            GetUIData()
            
            If (DataSource.IsAnyValueChanged)
                DataSource.Save()

                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"),DepartmentsTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"),DepartmentsTableControl).ResetData = True
            End If 
            
            ' These flags are always set, even when nothing was saved, so the next PreRender
            ' reloads and rebinds this row.
            DataChanged = True
            ResetData = True
			' The positions table is saved after this row, so the department record is written
			' before its nested rows.
			Dim PositionsTableControl As PositionsTableControl
            PositionsTableControl = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControl"),PositionsTableControl)
            PositionsTableControl.SaveData()
            
        End Sub

        Public Overridable Sub GetUIData()
            GetName()
        
        End Sub
        
        Public Overridable Sub GetName()

        End Sub
        ''' <summary>
        ''' Returns Nothing, so the row itself adds no filter.
        ''' </summary>
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
            Dim wc As BaseClasses.Data.WhereClause
            wc = Nothing
            
            Return wc
        End Function

        Public Overridable Sub Validate()
            Return
        
        End Sub
        ''' <summary>
        ''' A new record has nothing stored to delete, so the method returns without effect.
        ''' </summary>
        Public Overridable Sub Delete()
            
            If Me.IsNewRecord Then
                Return
            End If
        
            ' The key is rebuilt from the XML string that DataBind stored in view state.
            Dim pk As KeyValue = KeyValue.XmlToKey(RecordUniqueId)
        
            BaseDepartmentsTable.DeleteRecord(pk)
            ' Flagging the parent table makes it reload at PreRender, so the deleted row
            ' disappears from the list.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"),DepartmentsTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"),DepartmentsTableControl).ResetData = True
            
        End Sub
       

#End Region

#Region "Dynamic Control Methods"
        
        ''' <summary>
        ''' Rebinding is skipped when an earlier handler set ErrorOnPage, so the failed state stays
        ''' on screen. Any exception becomes a client alert instead of an error page, and
        ''' EndTransaction in Finally runs on every path.
        ''' </summary>
        Protected Overridable Sub Control_PreRender(sender as Object, e As EventArgs) Handles MyBase.PreRender
            Try
                DbUtils.StartTransaction
                If Not Page.ErrorOnPage AndAlso (Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then 
                    LoadData()
                    DataBind()
                End If
                RegisterPostBack
            Catch ex As Exception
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
        ''' Base state is restored first so ViewState is populated. Blank entries are skipped, which
        ''' keeps the defaults. Boolean.Parse reads the "True"/"False" text written by
        ''' SaveViewState.
        ''' </summary>
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            
            Dim isNewRecordValue As String = CType(ViewState("IsNewRecord"), String)
            If (Not isNewRecordValue Is Nothing AndAlso isNewRecordValue.Trim() <> "")
                Me.IsNewRecord = Boolean.Parse(isNewRecordValue)
            End If
            Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
            If (Not myCheckSum Is Nothing AndAlso myCheckSum.Trim() <> "") Then
                Me.CheckSum = myCheckSum
            End If
        
        End Sub
        
        ''' <summary>
        ''' The values are written before the base call so that they are included in the state it
        ''' returns.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState()
        End Function

        Public Overridable Sub SetDeleteRowButton()
        
        End Sub
        Public Overridable Sub SetEditRowButton()
        
        End Sub
        Public Overridable Sub SetExpandRowButton()
        
        End Sub
        
        ''' <summary>
        ''' The IsPageRefresh check stops a browser refresh that resubmits the click from deleting
        ''' again. On failure the transaction is rolled back and ErrorOnPage blocks the PreRender
        ''' rebind.
        ''' </summary>
        Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            Try
                DbUtils.StartTransaction
        
                If(Not Me.Page.IsPageRefresh) Then
                
                            Me.Delete()

                End If
                Me.Page.CommitTransaction(sender)
            Catch ex As Exception
                Me.Page.RollBackTransaction(sender)
                Me.Page.ErrorOnPage = True
                
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                    
            Finally
                DbUtils.EndTransaction
            End Try
        End Sub
        Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        
            ' The {DepartmentsTableControlRow:PK} placeholder is replaced with this row's key when
            ' the URL passes through ModifyRedirectUrl below.
            Dim url As String = "../Departments/Edit-Departments.aspx?Departments={DepartmentsTableControlRow:PK}"

            ' An incoming RedirectStyle value is passed on to the edit page.
            If (Me.Page.Request("RedirectStyle") <> "") Then
                url = url & "&RedirectStyle=" & Page.Request("RedirectStyle")
            End If

            Dim shouldRedirect As Boolean = true

            Try
                DbUtils.StartTransaction

                ' Expressions are resolved against this row first and then against the page, with
                ' values encrypted because the last argument is True.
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
        
            ' The redirect runs outside the Try because Response.Redirect ends the response with a
            ' ThreadAbortException, which the Catch would otherwise treat as an error.
            If shouldRedirect Then
                Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        
        End Sub
        ''' <summary>
        ''' Only the row whose button raised the event has its detail panel toggled. Every row in
        ''' the parent table then gets icons that match its own panel: an open panel shows
        ''' icon_expandcollapserow.gif and a closed one shows icon_expandcollapserow2.gif.
        ''' </summary>
        Public Overridable Sub ExpandRowButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        
            Try
                Dim ctl As DepartmentsTableControl = CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "DepartmentsTableControl"), DepartmentsTableControl)
                Dim recCtl() As DepartmentsTableControlRow = ctl.GetRecordControls()
                
                For i As Integer = 0 To recCtl.Length - 1
                    Dim recPanel As Control = BaseClasses.Utils.MiscUtils.FindControlRecursively(recCtl(i), "DepartmentsTableControlAltRow")
                    
                    If(Not recPanel is Nothing)
                       If(sender Is recCtl(i).ExpandRowButton) Then
                           recPanel.Visible = Not recPanel.Visible
                       End If
                       
                       If (recPanel.Visible)
                           recCtl(i).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
                           recCtl(i).ExpandRowButton.Attributes.Add("onmouseover","this.src='../Images/icon_expandcollapserow_over.gif'")
                           recCtl(i).ExpandRowButton.Attributes.Add("onmouseout","this.src='../Images/icon_expandcollapserow.gif'")
                       Else
                           recCtl(i).ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
                           recCtl(i).ExpandRowButton.Attributes.Add("onmouseover","this.src='../Images/icon_expandcollapserow_over2.gif'")
                           recCtl(i).ExpandRowButton.Attributes.Add("onmouseout","this.src='../Images/icon_expandcollapserow2.gif'")

                       End If
                    Else
                       ' A row without a DepartmentsTableControlAltRow panel sends the user to the
                       ' configuration page instead of toggling.
                       Me.Page.Response.Redirect("../Shared/ConfigureCollapseExpandRowBtn.aspx")
                       
                    End If
                    
                Next
                Exit Sub
            Catch ex As Exception
                Me.Page.ErrorOnPage = True
            
                    Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                    
            Finally
            End Try
        End Sub
      
#End Region

#Region "Properties"
        
        Public Overridable Property PreviousUIData() As System.Collections.Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
        End Property
        
        ''' <summary>
        ''' The key lives in view state, so it survives postbacks even after DataSource is gone.
        ''' </summary>
        Public Property RecordUniqueId As String
            Get
                Return CType(Me.ViewState("BaseDepartmentsTableControlRow_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseDepartmentsTableControlRow_Rec") = value
            End Set
        End Property
        
        ''' <summary>
        ''' This property replaces the base property with the DepartmentsRecord type, but it stores
        ''' the value in the base _DataSource field, so base-class code sees the same record.
        ''' </summary>
        Public Shadows Property DataSource() As Global.JobApplicationSystem.Business.DepartmentsRecord
            Get
                Return CType(Me._DataSource, Global.JobApplicationSystem.Business.DepartmentsRecord)
            End Get
            
            Set(ByVal value As Global.JobApplicationSystem.Business.DepartmentsRecord)
			Me._DataSource = value
            End Set
        End Property

		''' <summary>
		''' Saved to and restored from view state by SaveViewState and LoadViewState.
		''' </summary>
		Public Overridable Property CheckSum As String
			Get
				Return _checkSum
			End Get
			Set(ByVal value As String)
				_checkSum = value
			End Set
		End Property

        Public Property TotalPages() As Integer
		    Get
			    Return _TotalPages
		    End Get
		    Set(ByVal Value As Integer)
			    _TotalPages = Value
		    End Set
        End Property

        Public Property PageIndex() As Integer
		    Get
			    Return _PageIndex
		    End Get
		    Set(ByVal Value As Integer)
			    _PageIndex = Value
		    End Set
        End Property
        
        Public Property DisplayLastPage() As Boolean
		    Get
			    Return _DisplayLastPage
		    End Get
		    Set(ByVal Value As Boolean)
			    _DisplayLastPage = Value
		    End Set
        End Property
        
        ''' <summary>
        ''' Each child-control property searches this row's control tree by ID on every access. A
        ''' control that is not found gives Nothing.
        ''' </summary>
        Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property DepartmentsTabContainer() As AjaxControlToolkit.TabContainer
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsTabContainer"), AjaxControlToolkit.TabContainer)
            End Get
        End Property
        
        Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
        Public ReadOnly Property ExpandRowButton() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpandRowButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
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
        
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property
        
        Public ReadOnly Property PositionsTableControl() As PositionsTableControl
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsTableControl"), PositionsTableControl)
            End Get
        End Property
        
        ''' <summary>
        ''' Substitution is handed to the page with this row as the context, so placeholders resolve
        ''' against this row's record.
        ''' </summary>
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function

        ''' <summary>
        ''' A failure to get the record is ignored unless the URL contains "{", meaning a
        ''' placeholder needs record data. For example, "../Departments/Edit-Departments.aspx"
        ''' without braces resolves even with no record.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing

            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' The record may not be available yet.
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        ''' <summary>
        ''' When includeSession is False, the five-argument overload is called with False; otherwise
        ''' the call matches the shorter form above.
        ''' </summary>
        Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing

            Try
                rec = Me.GetRecord()
            Catch ex As Exception
                ' The record may not be available yet.
            End Try

            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If

            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

        ''' <summary>
        ''' The record already bound is preferred. Without one, the record is fetched by the stored
        ''' key, and with neither, an error is raised with a localized message.
        ''' </summary>
        Public Overridable Function GetRecord() As DepartmentsRecord
            If Not (Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If

            If Not (Me.RecordUniqueId Is Nothing) Then
                Return BaseDepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            End If

            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function

#End Region

#Region "Helper Properties"
        
        ''' <summary>
        ''' DirectCast raises InvalidCastException if the hosting page is not a BaseApplicationPage.
        ''' </summary>
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region

    End Class

End Namespace
