#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

Namespace Controls.Show_Education_Mobile

' Base class for the EducationRecordControl control on the Show-Education-Mobile page.

Public Class BaseEducationRecordControl 
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' This page control is used to display data for a single Education record.
        ''' </summary>
        ''' <seealso cref="JobApplicationSystem.Business.EducationRecord"></seealso>
        ''' <remarks>
        ''' </remarks>
        
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

        ''' <summary>
        ''' This control shows one Education record read-only. It rebinds in PreRender after a
        ''' change or refresh and keeps the record key and IsNewRecord in ViewState between
        ''' postbacks. Its Get*, Set*Label, Set*Button and Validate members are empty here so
        ''' subclasses can override them.
        ''' </summary>
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        End Sub 'Control_Init
    
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
            ' Returning the confirm result cancels the postback when the user declines. The
            ' resource text is placed inside a double-quoted script string, so it must not contain
            ' a double quote.
            Me.DeleteButton.Attributes.Add("onClick", "return (confirm(""" & Me.Page.GetResourceValue("DeleteConfirmOneRecord", "JobApplicationSystem") & """));")
            ' Handlers are attached on every Load. Postback click events are raised after Load, so
            ' they reach these handlers.
            AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click
            AddHandler Me.DeleteButton.Click, AddressOf DeleteButton_Click
            AddHandler Me.EditButton.Click, AddressOf EditButton_Click
            AddHandler Me.ApplicationID.Click, AddressOf ApplicationID_Click
         
        End Sub ' Control_Load


#Region " Helper Properties "

        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return _PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                _PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As Hashtable = New Hashtable
        
        
        Public Property RecordUniqueId() As String
            Get
                ' Kept in ViewState so the record key survives postbacks. GetRecord, LoadData and
                ' Delete all depend on it.
                Return CType(Me.ViewState("BaseEducationRecordControl_Rec"), String)
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEducationRecordControl_Rec") = value
            End Set
        End Property

        Public Property DataSource() As EducationRecord
            Get
                Return CType(Me._DataSource, EducationRecord)
            End Get
            Set(ByVal value As EducationRecord)
                Me._DataSource = value
            End Set
        End Property
        
        
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal value As String)
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String
        
        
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
        
        
        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get
            Set(ByVal value As Integer)
                Me._PageSize = value
            End Set
        End Property
        Private _PageSize As Integer
        
        
        Public Property TotalRecords() As Integer
            Get
                Return Me._TotalRecords
            End Get
            Set(ByVal value As Integer)
                
                ' TotalPages is recomputed only when PageSize is positive, so PageSize must be set
                ' before TotalRecords. For example, 25 records with PageSize 10 gives Ceiling(2.5)
                ' = 3 pages. With PageSize 0, TotalPages keeps its old value.
                If Me.PageSize > 0 Then
                    Me.TotalPages = CType(System.Math.Ceiling(value / Me.PageSize), Integer)
                End If
                Me._TotalRecords = value
                
            End Set
        End Property
        Private _TotalRecords As Integer
        
        
        Public Property DisplayLastPage() As Boolean
            Get
                Return Me._DisplayLastPage
            End Get
            Set(ByVal value As Boolean)
                Me._DisplayLastPage = value
            End Set
        End Property
        Private _DisplayLastPage As Boolean
        
        
        
        ' Gets a reference to the "ApplicationID" control.
        Public ReadOnly Property ApplicationID() As LinkButton
            Get
                ' Each access searches the control tree again. CType throws if the control found
                ' under this ID is not a LinkButton.
                Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationID"), LinkButton)
            End Get
        End Property
      
        ' Gets a reference to the "ApplicationIDLabel" control.
        Public ReadOnly Property ApplicationIDLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "ApplicationIDLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "AttendedFrom" control.
        Public ReadOnly Property AttendedFrom() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFrom"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "AttendedFromLabel" control.
        Public ReadOnly Property AttendedFromLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedFromLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "AttendedTo" control.
        Public ReadOnly Property AttendedTo() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedTo"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "AttendedToLabel" control.
        Public ReadOnly Property AttendedToLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "AttendedToLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "CancelButton" control.
        Public ReadOnly Property CancelButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CancelButton"), ImageButton)
            End Get
        End Property
      
        ' Gets a reference to the "CreditHoursCompleted" control.
        Public ReadOnly Property CreditHoursCompleted() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompleted"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "CreditHoursCompletedLabel" control.
        Public ReadOnly Property CreditHoursCompletedLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "CreditHoursCompletedLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "DeleteButton" control.
        Public ReadOnly Property DeleteButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "DeleteButton"), ImageButton)
            End Get
        End Property
      
        ' Gets a reference to the "EditButton" control.
        Public ReadOnly Property EditButton() As ImageButton
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "EditButton"), ImageButton)
            End Get
        End Property
      
        ' Gets a reference to the "Graduate" control.
        Public ReadOnly Property Graduate() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Graduate"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "GraduateLabel" control.
        Public ReadOnly Property GraduateLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "GraduateLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "Major" control.
        Public ReadOnly Property Major() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Major"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "MajorLabel" control.
        Public ReadOnly Property MajorLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "MajorLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "Minor" control.
        Public ReadOnly Property Minor() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Minor"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "MinorLabel" control.
        Public ReadOnly Property MinorLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "MinorLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "SchoolLocation" control.
        Public ReadOnly Property SchoolLocation() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocation"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "SchoolLocationLabel" control.
        Public ReadOnly Property SchoolLocationLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolLocationLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "SchoolName" control.
        Public ReadOnly Property SchoolName() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolName"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "SchoolNameLabel" control.
        Public ReadOnly Property SchoolNameLabel() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "SchoolNameLabel"), Literal)
            End Get
        End Property
      
        ' Gets a reference to the "Title" control.
        Public ReadOnly Property Title() As Literal
            Get
                Return CType(MiscUtils.FindControlRecursively(Me, "Title"), Literal)
            End Get
        End Property
        
        ' This modifies the redirect URL to preserve system parameters
        Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overloads Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession as Boolean) As String
            return  Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
                
        ' This function is used to evaluate expressions like [Field Name] in the URL
        ' It is used to pass parameter values from one page to another via the URL
        ' Note: it returns the url as is if there is no record available (such as would be the case
        '       when a new record was about to be added).
        Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String
            Dim rec As EducationRecord = Nothing
            
            ' Any exception from GetRecord is swallowed here. The check below decides whether a
            ' missing record matters.
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            
            ' A URL without "{" needs no record values, so a failed or empty GetRecord is
            ' tolerated. For example, "Edit.aspx?Education={PK}" needs a record and raises the
            ' localized error instead.
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function
        
        Public Overloads Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As EducationRecord = Nothing
            
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' Only the False case passes includeSession on to EvaluateExpressions. True uses the
            ' four-argument overload's default.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        
        ''' <summary>
        ''' DataSource is used first. After a postback it may be unset, so the record is read again
        ''' from the key kept in ViewState. With neither available, a localized error is thrown
        ''' rather than returning Nothing.
        ''' </summary>
        Public Overridable Function GetRecord() As EducationRecord
            If Not Me.DataSource Is Nothing Then
               Return Me.DataSource
            End If
            
            ' Try to reload the record object.
            
            If Not Me.RecordUniqueId Is Nothing Then
                Return BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
        
         
        ' Shortcut property to access the Page object as a BaseApplicationPage
        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' CType throws if the hosting page does not derive from BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
#End Region


      
        Public Overridable Sub LoadData()
            ' LoadData reads database data and assigns it to the DataSource.
            
            If (Not Me.RecordUniqueId Is Nothing) AndAlso (Me.RecordUniqueId.Trim <> "") Then
                
                ' A key already kept in ViewState takes precedence over the query string. The
                ' record is re-read from the database on every call.
                Me.DataSource = BaseEducationTable.GetRecord(Me.RecordUniqueId, True)
                Return
                
            End If
            
            ' CreateWhereClause throws when the Education query parameter is missing or blank. The
            ' exception leaves LoadData.
            Dim criteria As WhereClause = CreateWhereClause
            Dim pnl As Panel = CType(MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)
            If pnl IsNot Nothing Then
                ' The panel is shown first and hidden again below only when no record is found or
                ' no query runs.
                pnl.Visible = True
            End If
            If criteria IsNot Nothing AndAlso criteria.RunQuery Then
                
                ' Retrieve the record from the database.
                Dim recList() As EducationRecord = BaseEducationTable.GetRecords(criteria, Nothing, 0, 2)
                ' When nothing matches, DataSource keeps whatever it held before, and the panel is
                ' hidden. DataBind returns early if DataSource is Nothing.
                If recList.Length = 0 Then
                    ' No records matching query.
                    criteria.RunQuery = False
                    If pnl IsNot Nothing Then
                        pnl.Visible = False
                    End If
                Else
                    ' Only the first match is used. It is read again by its own key, the same way
                    ' a postback reload reads it.
                    Me.DataSource = BaseEducationTable.GetRecord(recList(0).GetID.ToXmlString(), True)
                End If
            Else	
                ' A blank record when no query runs keeps DataSource non-null for DataBind. The
                ' hidden panel keeps its default values off the page.
                Me.DataSource = New EducationRecord()
                
                If pnl IsNot Nothing Then
                    pnl.Visible = False
                End If
            End If
            
        End Sub
      
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to the values
            ' from the record.
            MyBase.DataBind()
            
            ' The following code block/s include the DataBind code specified
            ' on the Properties|Bindings tabs and any formatting code.
  			Me.ClearControlsFromSession()
            ' ClearControlsFromSession runs even when there is no record. Returning early leaves
            ' every field control as it was.
            If Me.DataSource Is Nothing Then Return
            Me.SetApplicationID()
            Me.SetApplicationIDLabel()
            Me.SetAttendedFrom()
            Me.SetAttendedFromLabel()
            Me.SetAttendedTo()
            Me.SetAttendedToLabel()
            Me.SetCreditHoursCompleted()
            Me.SetCreditHoursCompletedLabel()
            Me.SetGraduate()
            Me.SetGraduateLabel()
            Me.SetMajor()
            Me.SetMajorLabel()
            Me.SetMinor()
            Me.SetMinorLabel()
            Me.SetSchoolLocation()
            Me.SetSchoolLocationLabel()
            Me.SetSchoolName()
            Me.SetSchoolNameLabel()
            
            ' Setup initial security for user interface elements.
            Me.SetCancelButton()
            Me.SetDeleteButton()
            Me.SetEditButton()
            
            ' Initialize the page's current record if it hasn't been initialized already.

            Me.IsNewRecord = True
            ' Only a record with IsCreated set clears IsNewRecord. While IsNewRecord is True,
            ' Delete does nothing.
            If (Me.DataSource.IsCreated) Then
                Me.IsNewRecord = False
                
                ' Save the record's unique identifier to the control, which is saved to ViewState.
    
                If (Not Me.DataSource.GetID() Is Nothing) Then
                    ' The key goes to ViewState through RecordUniqueId. Later postbacks reload the
                    ' record with it in GetRecord and LoadData, and Delete uses it.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
    
                End If
    
    
            End If
            
        End Sub
      
        Public Overridable Sub SetApplicationID()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ApplicationIDSpecified Then
            
                Dim isExpandableNonCompositeForeignKey As Boolean
                Dim formattedValue As String = ""
                isExpandableNonCompositeForeignKey = EducationTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(BaseEducationTable.ApplicationID)
                
                ' The related record's display text is used only for an expandable single-column
                ' foreign key with display-as turned on. When no display text is found, the
                ' record's own Format of the column is used. In all other cases the raw ID is
                ' shown.
                If isExpandableNonCompositeForeignKey AndAlso BaseEducationTable.ApplicationID.IsApplyDisplayAs Then
                    formattedValue = BaseEducationTable.GetDFKA(Me.DataSource.ApplicationID.ToString, BaseEducationTable.ApplicationID, Nothing)
                    If formattedValue Is Nothing Then
                        formattedValue = Me.DataSource.Format(BaseEducationTable.ApplicationID)
                    End If
                Else
                    formattedValue = Me.DataSource.ApplicationID.ToString
                End If
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        ' Every run of 11 characters that are not space, "&", "<" or ">" gets a
                        ' <wbr/> after it, so long unbroken words can wrap on a narrow screen. For
                        ' example, "ABCDEFGHIJKLMN" becomes "ABCDEFGHIJK<wbr/>LMN". Comments, tags
                        ' and entities such as "&amp;" are matched whole, so a <wbr/> may follow
                        ' them but never lands inside them. Text holding both "<" and ">" is
                        ' treated as markup and left untouched.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.ApplicationID.Text = formattedValue
                ' The tooltip shows the text without the inserted <wbr/> break hints.
                Me.ApplicationID.ToolTip = "Go to " + HttpUtility.HtmlDecode(Me.ApplicationID.Text.Replace("<wbr/>", ""))
                
            Else
                
                ' With no record or no value, the column's formatted default is shown.
                Me.ApplicationID.Text = BaseEducationTable.ApplicationID.Format(BaseEducationTable.ApplicationID.DefaultValue)
                
            End If
            
        End Sub
        
        Public Overridable Sub SetAttendedFrom()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedFromSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedFrom)
                
            
                ' After HtmlEncode the text holds no "<" or ">", so the markup check below always
                ' passes for this field. The only markup in the result is the inserted <wbr/>.
                ' HtmlEncode of Nothing gives Nothing, which the IsNothing check covers.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.AttendedFrom.Text = formattedValue
                
            Else
                
                Me.AttendedFrom.Text = BaseEducationTable.AttendedFrom.Format(BaseEducationTable.AttendedFrom.DefaultValue)
                
            End If
        
            ' A Literal renders its Text as markup. &nbsp; keeps an empty value from collapsing
            ' its cell in the layout.
            If Me.AttendedFrom.Text Is Nothing OrElse Me.AttendedFrom.Text.Trim = "" Then
                Me.AttendedFrom.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetAttendedTo()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.AttendedToSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.AttendedTo)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.AttendedTo.Text = formattedValue
                
            Else
                
                Me.AttendedTo.Text = BaseEducationTable.AttendedTo.Format(BaseEducationTable.AttendedTo.DefaultValue)
                
            End If
        
            If Me.AttendedTo.Text Is Nothing OrElse Me.AttendedTo.Text.Trim = "" Then
                Me.AttendedTo.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetCreditHoursCompleted()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.CreditHoursCompletedSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.CreditHoursCompleted)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.CreditHoursCompleted.Text = formattedValue
                
            Else
                
                Me.CreditHoursCompleted.Text = BaseEducationTable.CreditHoursCompleted.Format(BaseEducationTable.CreditHoursCompleted.DefaultValue)
                
            End If
        
            If Me.CreditHoursCompleted.Text Is Nothing OrElse Me.CreditHoursCompleted.Text.Trim = "" Then
                Me.CreditHoursCompleted.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetGraduate()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GraduateSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Graduate)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.Graduate.Text = formattedValue
                
            Else
                
                Me.Graduate.Text = BaseEducationTable.Graduate.Format(BaseEducationTable.Graduate.DefaultValue)
                
            End If
        
            If Me.Graduate.Text Is Nothing OrElse Me.Graduate.Text.Trim = "" Then
                Me.Graduate.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetMajor()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MajorSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Major)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.Major.Text = formattedValue
                
            Else
                
                Me.Major.Text = BaseEducationTable.Major.Format(BaseEducationTable.Major.DefaultValue)
                
            End If
        
            If Me.Major.Text Is Nothing OrElse Me.Major.Text.Trim = "" Then
                Me.Major.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetMinor()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.MinorSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.Minor)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.Minor.Text = formattedValue
                
            Else
                
                Me.Minor.Text = BaseEducationTable.Minor.Format(BaseEducationTable.Minor.DefaultValue)
                
            End If
        
            If Me.Minor.Text Is Nothing OrElse Me.Minor.Text.Trim = "" Then
                Me.Minor.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetSchoolLocation()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolLocationSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolLocation)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.SchoolLocation.Text = formattedValue
                
            Else
                
                Me.SchoolLocation.Text = BaseEducationTable.SchoolLocation.Format(BaseEducationTable.SchoolLocation.DefaultValue)
                
            End If
        
            If Me.SchoolLocation.Text Is Nothing OrElse Me.SchoolLocation.Text.Trim = "" Then
                Me.SchoolLocation.Text = "&nbsp;"
            End If
            
        End Sub
        
        Public Overridable Sub SetSchoolName()
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.SchoolNameSpecified Then
            
                Dim formattedValue As String = Me.DataSource.Format(BaseEducationTable.SchoolName)
                
            
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
            
                If Not IsNothing(formattedValue) Then
                    If (formattedValue.IndexOf("<") < 0) OrElse (formattedValue.IndexOf(">") < 0) Then
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.SchoolName.Text = formattedValue
                
            Else
                
                Me.SchoolName.Text = BaseEducationTable.SchoolName.Format(BaseEducationTable.SchoolName.DefaultValue)
                
            End If
        
            If Me.SchoolName.Text Is Nothing OrElse Me.SchoolName.Text.Trim = "" Then
                Me.SchoolName.Text = "&nbsp;"
            End If
            
        End Sub
        
      
        
        Public Overridable Sub SetApplicationIDLabel()
        End Sub
        
        Public Overridable Sub SetAttendedFromLabel()
        End Sub
        
        Public Overridable Sub SetAttendedToLabel()
        End Sub
        
        Public Overridable Sub SetCreditHoursCompletedLabel()
        End Sub
        
        Public Overridable Sub SetGraduateLabel()
        End Sub
        
        Public Overridable Sub SetMajorLabel()
        End Sub
        
        Public Overridable Sub SetMinorLabel()
        End Sub
        
        Public Overridable Sub SetSchoolLocationLabel()
        End Sub
        
        Public Overridable Sub SetSchoolNameLabel()
        End Sub
        
        
        Public Overridable Sub ResetControl()

        End Sub


        
        ' The EvaluateFormula function is used to evaluate a function or expression.
        ' It is generally functionality added into the values selected from a table 
        ' record that formats the column values in a certain way. This formatting is 
        ' specified in the formula. 
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format as String, ByVal variables as IDictionary(Of String, Object), ByVal includeDS as Boolean, ByVal e as FormulaEvaluator) As String
            ' A caller-supplied evaluator is reused. Its variables are cleared first, so values
            ' from an earlier call cannot leak into this one.
            If e Is Nothing Then e = New FormulaEvaluator(Nothing)
            e.Variables.Clear()
            If variables IsNot Nothing
                For Each entry as KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(entry.Key, entry.Value)
                Next
            End If
            If dataSourceForEvaluate Is Nothing
                ' With no explicit record, formulas are evaluated against this control's record.
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            e.CallingControl = Me
            Dim ret as Object = e.Evaluate(formula)
            ' A formula that evaluates to Nothing yields an empty string, not an exception.
            If ret Is Nothing Then Return ""
            ' format is applied only when the formula does not call Format( itself, which avoids
            ' formatting twice. An empty formula still gets the format.
            If format IsNot Nothing AndAlso (String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0) Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(ret, format)
            Else
                Return ret.ToString()
            End If
        End Function 'EvaluateFormula

        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format as String, ByVal variables as IDictionary(Of String, Object), ByVal includeDS as Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format as String, ByVal variables as IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format as String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables as IDictionary(Of String, Object), ByVal e as FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal dataSourceForEvaluate As BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String, ByVal includeDS as Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function 'EvaluateFormula
        
        Public Overridable Overloads Function EvaluateFormula(ByVal formula as String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function 'EvaluateFormula
      

      
        ' There are two ways data is saved to the database: 
        ' (1) Explicit saves :- By calling "Save" or "Delete" methods of a database table or record.
        ' This is how you save a single record or a set of records.
        '
        ' (2) Implicit saves :- Data may be saved to the database by calling the "SaveData" method of 
        ' a page control. "SaveData" automatically saves the data in a page to the datasource, 
        ' by calling the SaveData method of each page control which in turn call the "Save" methods of 
        ' associated database tables (or record).
        
        Public Overridable Sub RegisterPostback()
        End Sub
    
        Public Overridable Sub SaveData()
            ' Must load the record in case it wasn't.
            Me.LoadData()
    
            Dim pnl As Panel = CType(MiscUtils.FindControlRecursively(Me, "EducationRecordControlPanel"), Panel)
            ' A hidden panel means LoadData found no record or ran no query, so there is nothing
            ' to save.
            If Not (IsNothing(pnl)) AndAlso Not pnl.Visible Then
                Return
            End If
    
            If (IsNothing(Me.DataSource)) Then
                
                Return
    
            End If
            
            ' Validate runs before the UI values are read. Any exception it throws stops the save.
            Me.Validate()
            ' Every Get* method here is empty. Unless a subclass overrides them, no UI value
            ' reaches the record, and Save below runs only if something else changed it.
            Me.GetUIData()
            
        	If Me.DataSource.IsAnyValueChanged Then
        		' Only save if this is a new row or any field has been modified.
                Me.DataSource.Save()
            End If
    
            ' Set even when nothing was saved, so PreRender reloads and rebinds the record.
            Me.DataChanged = True 
            Me.ResetData = True
    
        End Sub
        
        Public Overridable Sub GetUIData()
            Me.GetApplicationID()
            Me.GetAttendedFrom()
            Me.GetAttendedTo()
            Me.GetCreditHoursCompleted()
            Me.GetGraduate()
            Me.GetMajor()
            Me.GetMinor()
            Me.GetSchoolLocation()
            Me.GetSchoolName()
    
        End Sub
      
        Public Overridable Sub GetApplicationID()
        End Sub
      
        Public Overridable Sub GetAttendedFrom()
        End Sub
      
        Public Overridable Sub GetAttendedTo()
        End Sub
      
        Public Overridable Sub GetCreditHoursCompleted()
        End Sub
      
        Public Overridable Sub GetGraduate()
        End Sub
      
        Public Overridable Sub GetMajor()
        End Sub
      
        Public Overridable Sub GetMinor()
        End Sub
      
        Public Overridable Sub GetSchoolLocation()
        End Sub
      
        Public Overridable Sub GetSchoolName()
        End Sub
      
        
        ' Generate an SQL filter (ie, WHERE clause.
        Public Overridable Function CreateWhereClause() As WhereClause
            
            ' The shared table instance may carry a filter set elsewhere. It is cleared so the key
            ' lookup below is not narrowed by it.
            EducationTable.Instance.InnerFilter = Nothing
            
            ' This is the where clause for finding the currently selected record being
            ' rendered by this control. It is essentially a retrieval of the primary key column
            ' value(s) for the currently selected record, which were presumably put in the query
            ' string parameters.
            Dim wc As WhereClause = new WhereClause()
            
            ' The Education parameter arrives encrypted and must decrypt to a non-blank key.
            ' Otherwise the localized "URL parameter missing" error is thrown with {URL} replaced
            ' by "Education".
            Dim searchTextQueryStringValue AS String = CType(Me.Page.Decrypt( Me.Page.Request.QueryString("Education")), String)
            If searchTextQueryStringValue Is Nothing OrElse searchTextQueryStringValue.Trim() = "" Then
                ' Localization Support
                Throw New Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Education"))
            End If
            ' The decrypted key is kept in Session under this page-specific name.
            HttpContext.Current.Session("QueryString in Show-Education-Mobile") = searchTextQueryStringValue
            ' The key may be an XML key or a plain column value. Both forms end up as an equality
            ' test on ID0.
            If KeyValue.IsXmlKey(searchTextQueryStringValue) Then
                
                ' The key is passed either in XML format or as a plain single column value.
                 
                Dim singleKey As KeyValue = KeyValue.XmlToKey(searchTextQueryStringValue)

                wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, singleKey.GetColumnValueString(EducationTable.ID0))
                
            Else
                wc.iAND(EducationTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, searchTextQueryStringValue)

            End If


            Return wc


            
        End Function 
    
         Public Overridable Function CreateWhereClause(ByVal searchText as String, ByVal fromSearchControl as String _
            , ByVal AutoTypeAheadSearch as string, ByVal AutoTypeAheadWordSeparators as string) As WhereClause
            
            ' This overload adds no conditions, so the returned WhereClause does not filter.
            EducationTable.Instance.InnerFilter = Nothing
            
            Dim wc As WhereClause = new WhereClause()
            
            Return wc
            
        End Function 
    
        Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer _
            , ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList) As Boolean
            
            Return Me.FormatSuggestions(prefixText, resultItem, columnLength _
            , AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
            
        End Function
         Public Overridable Overloads Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength as Integer _
            , ByVal AutoTypeAheadDisplayFoundText as String, ByVal autoTypeAheadSearch as String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As System.Collections.ArrayList, ByVal stripHTML As Boolean) As Boolean
          
    
            ' Format Suggestions in the AutoTypeAhead 
            ' This method should keep the property of the text as close to the database as possible.  
            ' The AutoTypeAhead control however will encode the text sent in the extender. 
            ' This being the case to display HTML the text needs to be decoded through an efficient means. 
            ' Most such routines have a tendency to muck up the actual text passing though them.  
            
            If stripHTML Then ' Then the retrieved string has HTML to be stripped or it is in Rich Text Format (RTF)
                prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            
            ' Upper-casing both strings with the current culture makes the search
            ' case-insensitive. offset is -1 when the prefix does not occur at all.
            Dim offset As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            
            Dim subset As String = ""
            Dim StartWithWordSeparatorFound As Boolean = False
            Dim suggestionAdded As Boolean = False
            
            ' AutoTypeAheadWordSeparators is joined into the pattern as regex text. prefixText is
            ' escaped, so regex metacharacters in it are matched as literal text.
            If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And offset <> 0 Then
                ' This section will find substrings that start in the middle of the string
                Dim pattern As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If pattern.IsMatch(resultItem) Then
                    offset = pattern.Match(resultItem).Index
                    StartWithWordSeparatorFound = True
                End If
                
                If offset >= 0 AndAlso resultItem.Chars(offset).ToString() <> " " Then ' still could be starting in the middle of a word.
                    Dim pattern2 As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If pattern2.IsMatch(resultItem) Then
                        offset = pattern2.Match(resultItem).Index
                        StartWithWordSeparatorFound = True
                    End If
                End If
            End If
            
            
            ' Only matches at the start, after a word separator, or in "anywhereinstring" mode go
            ' on to build a suggestion. Anything else returns False with nothing added.
            If offset = 0 Or StartWithWordSeparatorFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                
                ' This is only called for substrings that start with the prefix text
                
                If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                    Dim tempPattern As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso tempPattern.IsMatch(resultItem) Then
                        offset = tempPattern.Match(resultItem).Index
                        StartWithWordSeparatorFound = True
                    End If
                    
                    ' When the text from the match onward fits in the column, it is taken
                    ' unchanged. Otherwise it is cut to whole words. For example, with
                    ' columnLength 20, a 30-character item and offset 5, 25 > 20, so the words
                    ' between positions 5 and 25 are taken.
                    If Len(resultItem) - offset <= columnLength Then
                        If offset = 0 Then
                            subset = resultItem
                        Else
                            subset = resultItem.Substring(offset)
                        End If
                    Else
                        subset = StringUtils.GetSubstringWithWholeWords(resultItem, offset, offset + columnLength, StringUtils.Direction.Forward)
                    End If
                Else
                    If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                        ' CInt rounds halves to the even number. For example, columnLength 25
                        ' gives 12 and columnLength 27 gives 14.
                        Dim HalfOfColumnLength As Integer = CInt(columnLength / 2)
                        ' These branches choose which part of a long item to show so the match
                        ' stays visible: the tail when the match is near the end, the head when it
                        ' is near the start, and otherwise a window centred on the match.
                        If Len(resultItem) <= columnLength Then ' Full string is smaller than the column length
                            subset = resultItem
                        ElseIf offset + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - offset < HalfOfColumnLength Then
                            ' When the substring found starts close to the end of the string return the tailing part of the string
                            subset = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        ElseIf offset <= HalfOfColumnLength Then
                            ' When the substring starts close to the beginning of the string return the beginning of the string
                            subset = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                        Else
                            ' When the substring exceeds the column length and starts in the middle of the string attempt to center the substring in the column
                            subset = StringUtils.GetSubstringWithWholeWords(resultItem, offset - HalfOfColumnLength, offset - HalfOfColumnLength + columnLength, StringUtils.Direction.Both)
                        End If
                        
                    Else
                        ' The display window ends at the first whitespace after the match, or at
                        ' the end of the item. Up to columnLength characters before that point are
                        ' kept.
                        If StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then  'At the end of Matched String (from the end of the word)
                            Dim patternSL As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(offset, 0), System.StringComparison.CurrentCultureIgnoreCase)
                            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), offset + 1) Else endOfMatch = offset + 1
                            If patternSL.IsMatch(resultItem, endOfMatch) Then
                                offset = patternSL.Match(resultItem, endOfMatch).Index
                            Else
                                offset = resultItem.Length
                            End If
                            
                            If offset > Len(resultItem) Then
                                offset = Len(resultItem)
                            End If
                            
                            If offset <= columnLength Then
                                subset = resultItem.Substring(0, offset)
                            Else
                                subset = StringUtils.GetSubstringWithWholeWords(resultItem, offset - columnLength, offset, StringUtils.Direction.Backward)
                            End If
                            
                        End If
                    End If
                End If
                
                
                ' since string is sometime cut there is a need to strip extra text such as carriage return or line feed for display in the autotypeahead on
                ' client side.  
                
                ' strip any extraneous line feed and carriage return or the tag <br/>
                Dim NewLineOffset As Integer = subset.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
                ' The cut can drop the matched text. When the prefix no longer appears in subset,
                ' the item is not offered. This also covers an unrecognised
                ' AutoTypeAheadDisplayFoundText, which leaves subset empty.
                If NewLineOffset < 0 Then
                    ' The foundtext was not located in the case adjusted string valuesubset (substring of the string from the database)
                    ' No point to display string since the user cannot see the actual
                    ' value selected from the database.
                    Return False
                End If
                
                Dim firstnewline As Integer = -1
                Dim secNewline As Integer = -1
                ' Cuts the suggestion at the first line break after the match, so only the
                ' matching line is shown in the drop-down.
                Dim ps As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If ps.IsMatch(subset, NewLineOffset) Then
                    firstnewline = ps.Match(subset, NewLineOffset).Index
                End If
                
                If firstnewline > -1 Then
                    subset = subset.Substring(0, firstnewline)
                End If
                
                ' Searches right to left from the match for the nearest preceding line break, and
                ' drops everything up to and including it. subset was only cut after
                ' NewLineOffset, so that index is still valid here.
                Dim psbackwards As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(" & vbCr & vbLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
                    ' Use the index of the NewLineOffset - found text as this is where we are starting from.
                    If psbackwards.IsMatch(subset, NewLineOffset) Then
                        secNewline = psbackwards.Match(subset, NewLineOffset).Index
                    End If
                
                    If secNewline > -1 Then
                        subset = subset.Substring(secNewline + psbackwards.Match(subset, NewLineOffset).Length)
                    End If
                    
                    ' Empty strings and exact duplicates, compared with case, are not added. The
                    ' same text is never offered twice.
                    If Not String.IsNullOrEmpty(subset) AndAlso Not resultList.Contains(subset) Then
                        resultList.Add(subset)
                        suggestionAdded = True
                    End If
                End If
                
                Return suggestionAdded
            End Function
    
        ' This function validates data on the Page. 
        ' If you add any custom validation logic add it here.

        Public Overridable Sub Validate()
            ' To add your custom validation logic add it here.
        End Sub

      
        ' Delete will delete the current record from the database.
        Public Overridable Sub Delete()
        
            ' An unsaved record has no stored key, so there is nothing to delete.
            If Me.IsNewRecord Then
                Return
            End If
            
            ' RecordUniqueId must hold the XML key written in DataBind.
            Dim pageKey As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
            
            Call BaseEducationTable.DeleteRecord(pageKey)

        End Sub
        

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            
            Try
                
                ' The reload runs inside a transaction. EndTransaction in Finally always closes
                ' it, even after an error.
                DbUtils.StartTransaction
                Me.RegisterPostback()

                ' Data is reloaded only when no error is on the page, so values from a failed
                ' postback stay visible. A reload also happens on a page refresh or after a save
                ' or delete.
                If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                    Me.LoadData()
                    Me.DataBind()
                    
                End If
                
                
    
            Catch ex As Exception
                ' Errors during reload are shown as a browser alert instead of failing the page.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
    
            Finally
                DbUtils.EndTransaction

            End Try
            
        End Sub
        
        Protected Overrides Sub SaveControlsToSession()
            ' The controls on the Page are volatile, in that the user can change the values.
            ' In order to maintain the state for the life of the Page, the controls
            ' need to be saved into the Session before the Page is unloaded and then
            ' restored when the Page is reloaded.

            MyBase.SaveControlsToSession()

        End Sub
        
        
        Protected Overrides Sub ClearControlsFromSession()
            MyBase.ClearControlsFromSession()
            
        End Sub
        
        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            ' Load ViewState into the Page information.
            MyBase.LoadViewState(savedState)
            
            ' Blank or missing entries are ignored, so the defaults stay in place.
            Dim isNewRecordText As String = CType(Me.ViewState("IsNewRecord"), String)
            If Not isNewRecordText Is Nothing AndAlso isNewRecordText.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(isNewRecordText)
            End If
            
            Dim myCheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If Not myCheckSum Is Nothing AndAlso myCheckSum.Trim <> "" Then
                Me.CheckSum = myCheckSum
            End If
            
        End Sub

        Protected Overrides Function SaveViewState() As Object
    
            ' Save ViewState.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            Me.ViewState("CheckSum") = Me.CheckSum
            
            
            Return MyBase.SaveViewState()
        End Function
        
        Public Overridable Sub SetCancelButton()
        End Sub
          
        Public Overridable Sub SetDeleteButton()
        End Sub
          
        Public Overridable Sub SetEditButton()
        End Sub
          
         
        ' Click handler for CancelButton
        Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
            
            Dim stayBack As Boolean = True 
            
            Try
                ' A missing parameter reads as Nothing, which VB compares equal to "". In that
                ' case the redirect path is taken. A non-empty target means the page is open as a
                ' popup, so it is closed by script instead of redirecting.
                If (Page.Request("target") <> "") Then
                    stayBack = False
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
                End If
                
            Catch ex As Exception
                
                ' Report the error message to the end user
                stayBack = False
                Me.Page.ErrorOnPage = True
                
                ' Localization.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                
            End Try
            
            ' Redirect to a page.
            If (stayBack) Then
                  
                ' Save UI controls to Session
                Me.Page.ShouldSaveControlsToSession = True
                
                ' Redirect back to the last page visited via ASP.NET
                Me.Page.RedirectBack()
                
            End If
  
        End Sub
        
        ' Click handler for DeleteButton
        Public Overridable Sub DeleteButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        
            Dim shouldRedirect As Boolean = True
            Dim target As String = ""
            Try
                DbUtils.StartTransaction
                
                ' On a page refresh the delete step is skipped. The commit and the popup or
                ' redirect handling below still run.
                If Not Me.Page.IsPageRefresh Then
                    
                    ' GetRecord throws when no key is available. This check covers a Nothing
                    ' result.
                    If (IsNothing(Me.GetRecord)) Then
                        Throw New Exception(Page.GetResourceValue("Err:NoRecSelected", "JobApplicationSystem"))
                        
                    End If
                    Me.Delete()
                    
                    Me.DataChanged = True
                    Me.ResetData = True
                
                End If
                ' The delete is committed before the URL parameters are read. Later errors in this
                ' block still reach the Catch.
                Me.Page.CommitTransaction(sender)
                
                Dim dfka As String = ""
                Dim indexField As String = ""
                Dim formula As String = ""
                Dim value As String = ""
                Dim displayValue As String = ""
                
                If Not String.IsNullOrEmpty(Me.Page.Request("Target")) Then
                    target = Me.Page.GetDecryptedURLParameter("Target")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("IndexField")) Then
                    indexField = Me.Page.GetDecryptedURLParameter("IndexField")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("Formula")) Then
                    formula = Me.Page.GetDecryptedURLParameter("Formula")
                End If
                If Not String.IsNullOrEmpty(Me.Page.Request("DFKA")) Then
                    dfka = Me.Page.GetDecryptedURLParameter("DFKA")
                End If
                
                ' In popup mode the caller receives the indexField column value, plus a display
                ' value. The display value comes from the formula if one is given, otherwise from
                ' the DFKA column, and otherwise it is the value itself.
                If target <> "" AndAlso indexField <> "" Then
                    ' When DataSource is Nothing, value and displayValue stay empty strings.
                    If Me IsNot Nothing AndAlso Me.DataSource IsNot Nothing Then
                        value = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(indexField)).ToString()
                        If formula <> "" Then
                            Dim variables As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                            variables.Add(Me.DataSource.TableAccess.TableDefinition.TableCodeName, Me.DataSource)
                            displayValue = EvaluateFormula(formula, Me.DataSource, Nothing, variables)
                        ElseIf dfka = "" Then
                            displayValue = value
                        Else
                            displayValue = Me.DataSource.GetValue(Me.DataSource.TableAccess.TableDefinition.ColumnList.GetByAnyName(dfka)).ToString()
                        End If
                    End If
                    ' Falls back to the raw value when the display value is Nothing.
                    If displayValue Is Nothing Then
                        displayValue = value
                    End If
                    MiscUtils.RegisterAddButtonScript(Me, target, value, displayValue)
                    shouldRedirect = False
                ElseIf target <> "" Then
                    ' A target without indexField still notifies the caller, but passes no value.
                    MiscUtils.RegisterAddButtonScript(Me, target, Nothing, Nothing)
                    shouldRedirect = False
                End If
                
                ' Any code that refers to the database, should be between the BeginTransaction/EndTransaction calls.
            Catch ex As Exception
                ' Upon error, rollback the transaction
                
                Page.RollBackTransaction(sender)
                ' No redirect on error, so the alert stays on the current page.
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                
                ' Report the error message to the end user
                ' Localization.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
                
            Finally
                DbUtils.EndTransaction
                
            End Try
            
            If (shouldRedirect) Then
                
                ' Controls are saved to Session before returning to the previous page.
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.RedirectBack()
                
            End If
            
        End Sub ' DeleteButton_Click
        
        ' Click handler for EditButton
        Public Overridable Sub EditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)
        
            ' {PK} is replaced with the current record's key by ModifyRedirectUrl. That needs a
            ' record: without one, EvaluateExpressions throws, the Catch shows the alert, and no
            ' redirect happens.
            Dim url As String = "../Education/Edit-Education-Mobile.aspx?Education={PK}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url +=  "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
            End If

            Dim shouldRedirect As Boolean = True
            Try
                DbUtils.StartTransaction

                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
                

            Catch ex As Exception
                ' Report the error message to the end user
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                
                ' Report the error message to the end user
                ' Localization.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
                
            End Try
            
            If (shouldRedirect) Then
                
                ' Transfer to a new page
                Me.Page.ShouldSaveControlsToSession = True
                ' Response.Redirect ends the response by throwing ThreadAbortException. The call
                ' sits after the Try block, so that exception is never reported as an error alert.
                Me.Page.Response.Redirect(url)
            
            End If

        End Sub

        ' Click handler for ApplicationID
        Public Overridable Sub ApplicationID_Click(ByVal sender As Object, ByVal args As System.EventArgs)
        
            ' The placeholder is resolved against this control's record by EvaluateExpressions. It
            ' throws when no record can be loaded, because the URL contains "{".
            Dim url As String = "../Applications/Show-Applications-Mobile.aspx?Applications={EducationRecordControl:FK:ApplicationsEducation}"
            If Me.Page.Request("RedirectStyle") <> "" Then
                url +=  "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
            End If

            Dim shouldRedirect As Boolean = True
            Try
                DbUtils.StartTransaction

                url = ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
                

            Catch ex As Exception
                ' Report the error message to the end user
                Page.RollBackTransaction(sender)
                shouldRedirect = False
                Me.Page.ErrorOnPage = True
                
                ' Report the error message to the end user
                ' Localization.
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)

            Finally
                DbUtils.EndTransaction()
                
            End Try
            
            If (shouldRedirect) Then
                
                ' Transfer to a new page
                Me.Page.ShouldSaveControlsToSession = True
                ' Response.Redirect is kept outside the Try block, so its ThreadAbortException
                ' does not reach the Catch.
                Me.Page.Response.Redirect(url)
            
            End If

        End Sub
        
    End Class

End Namespace
