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

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils

Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Applications_Mobile


Public Class BaseEmploymentHistoryTableControlRow
        Inherits BaseApplicationRecordControl
        
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    
        
        End Sub

        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            

            ' The following code makes the entire row clickable and redirect to the appropriate show page.
            ' If you do not want the rows clickable, comment out this line.
            AddHandler ViewRowButton1.Click, AddressOf ViewRowButton1_Click


        End Sub
        
        ''' <summary>
        ''' Loads by RecordUniqueId when it is set. Otherwise it starts a new unsaved record.
        ''' </summary>
        Public Overridable Sub LoadData()
            ' Read data from database. Returns an object of data source
            If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
                DataSource = Business.BaseEmploymentHistoryTable.GetRecord(Me.RecordUniqueId, True)
            Else
                DataSource = New Business.EmploymentHistoryRecord()
            End If
        
        End Sub
        
            
        ''' <summary>
        ''' Controls are filled only after the session cleanup, and only when a DataSource exists.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method allows you to bind the DataSource object content to the
            ' current WebUserControl.
            
            ' The DataBind method is generated to facilitate setting the user interface
            ' controls of the WebUserControl with the appropriate actual data from the database.
            ' It calls the SetControls and other control methods.
            ' Although you can write code here, the code should likely be written into the 
            ' SetControls* methods or the methods that they call.  This allows you to override
            ' these methods to customize binding behavior.
            
            MyBase.DataBind()
            
            ' ****************************************
            ' If you have events being created in the SetControlsValuesMethods
            ' or methods that it calls, you should remove the controls from the Session inside ClearControlsFromSession()
            ' The ClearControlsFromSession() method is seperate from the rest of the code inorder
            ' to allow the WebUserControl to be used in a dynamic binding with multiple datasources.
            ClearControlsFromSession()
            
            ' Make sure that the DataSource is initialized.
            If DataSource Is Nothing Then
                Return
            End If
           
            ' Setup the binding for each control in the WebUserControl.
            
            ' Call all the set control methods to set the values.
        
            SetDateStarted()
            
            SetEmployerLocation()
            
            SetEmployerName()
            
            SetViewRowButton1()
            
            
            ' Reached only with a non-null DataSource. The early return above leaves IsNewRecord
            ' and RecordUniqueId as they were.
            IsNewRecord = True
            If DataSource.IsCreated Then
                IsNewRecord = False
                If DataSource.GetID IsNot Nothing Then
                    ' Store the key as XML so Delete can rebuild it with KeyValue.XmlToKey after a
                    ' postback.
                    RecordUniqueId = DataSource.GetID.ToXmlString()
                End If
            End If
            
            Dim isEmpty As Boolean = False
       
        End Sub
        
        Public Overridable Sub SetDateStarted()
        
            If Not DataSource Is Nothing AndAlso DataSource.DateStartedSpecified Then
        
                Dim formattedValue As String = DataSource.Format(EmploymentHistoryTable.DateStarted)
                
                ' Encode before adding the <wbr/> hints, since the Literal writes its text without
                ' encoding.
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' HtmlEncode has already run, so this adds raw <wbr/> break hints that
                        ' must not be encoded again. Comments, tags and entities such as &amp; are
                        ' matched whole and never split. Any other run of 11 non-space characters
                        ' gets a break after it, so "ABCDEFGHIJKLMN" becomes
                        ' "ABCDEFGHIJK<wbr/>LMN" and long words can wrap on a narrow mobile
                        ' screen.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.DateStarted.Text = formattedValue
        
                Else
                    ' No data source or no stored value, so show the column's formatted default
                    ' instead.
                    Me.DateStarted.Text = EmploymentHistoryTable.DateStarted.Format(EmploymentHistoryTable.DateStarted.DefaultValue)
                End If
                If DateStarted.Text Is Nothing OrElse DateStarted.Text.Trim = "" Then
                    ' A non-breaking space keeps an empty cell from collapsing in the row layout.
                    DateStarted.Text = "&nbsp;"
                End If

                
        End Sub
        Public Overridable Sub SetEmployerLocation()
        
            If Not DataSource Is Nothing AndAlso DataSource.EmployerLocationSpecified Then
        
                Dim formattedValue As String = DataSource.Format(EmploymentHistoryTable.EmployerLocation)
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Same encode-then-break rule as DateStarted: entities stay whole and a
                        ' break is added after every 11 non-space characters.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.EmployerLocation.Text = formattedValue
        
                Else
                    Me.EmployerLocation.Text = EmploymentHistoryTable.EmployerLocation.Format(EmploymentHistoryTable.EmployerLocation.DefaultValue)
                End If
                If EmployerLocation.Text Is Nothing OrElse EmployerLocation.Text.Trim = "" Then
                    EmployerLocation.Text = "&nbsp;"
                End If

                
        End Sub
        Public Overridable Sub SetEmployerName()
        
            If Not DataSource Is Nothing AndAlso DataSource.EmployerNameSpecified Then
        
                Dim formattedValue As String = DataSource.Format(EmploymentHistoryTable.EmployerName)
                
                formattedValue = HttpUtility.HtmlEncode(formattedValue)
                
                If Not IsNothing(formattedValue) Then
                    If formattedValue.IndexOf("<") < 0 OrElse formattedValue.IndexOf(">") < 0 Then
                        ' Same encode-then-break rule as DateStarted: entities stay whole and a
                        ' break is added after every 11 non-space characters.
                        formattedValue = System.Text.RegularExpressions.Regex.Replace(formattedValue, "(<!--(.|\s)*?-->)+|(<[^>]*>)+|(&[^;&<>]*;)+|[^&<>\s]{11}", "$&<wbr/>")
                    End If
                End If
                
                Me.EmployerName.Text = formattedValue
        
                Else
                    Me.EmployerName.Text = EmploymentHistoryTable.EmployerName.Format(EmploymentHistoryTable.EmployerName.DefaultValue)
                End If
                If EmployerName.Text Is Nothing OrElse EmployerName.Text.Trim = "" Then
                    EmployerName.Text = "&nbsp;"
                End If

                
        End Sub
        
    
        ''' <summary>
        ''' AddressOf on an Overridable method binds through this instance, so a subclass override
        ''' of EvaluateFormula is the one called.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula
   
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            
            
            ' Callers may pass an evaluator to reuse. Otherwise a new one is made per call.
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If

            ' Clear variables left by an earlier call before adding this call's set.
            e.Variables.Clear()
            
            If variables IsNot Nothing Then
                Dim enumerator As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator()
                While enumerator.MoveNext()
                    e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
                End While
            End If

            ' This is here for backwards compatibility.  Probably not needed.
            ' (except for Evaluate Formula on the actions list panel) 
            If dataSourceForEvaluate Is Nothing Then
                ' With no record given, formulas run against this row's DataSource.
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me
            
            Dim value As Object = e.Evaluate(formula)

            If value Is Nothing Then
                ' A Nothing result becomes an empty string instead of being passed to formatting.
                Return ""
            End If
            
            If Not String.IsNullOrEmpty(format) 
                ' Skip the outer format when the formula calls Format( itself, so the value is not
                ' formatted twice.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then     
                    Return Data.BaseFormulaUtilsGEN.Format(value, format)
                End If
            End If

            Return value.ToString()

        End Function

        ''' <summary>
        ''' Every overload passes Nothing as the evaluator, so a new evaluator is created unless one
        ''' is supplied.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
                  
        
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
         
         
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal format As String) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
         
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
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

      
        Public Overridable Sub RegisterPostback() 
            
        End Sub
        
        
        Public Overridable Sub SaveData()
            'Loads the data from the database into the data source object.
            LoadData()
            
            ' Gets the parent control.
           
            Dim parentRecCtl As ApplicationsRecordControl = CType(Page.FindControlRecursively("ApplicationsRecordControl"), ApplicationsRecordControl)
            ' The parent's DataSource can be unset when this row saves first, so load it before
            ' reading its ID.
            If (Not IsNothing(parentRecCtl)) AndAlso IsNothing (parentRecCtl.DataSource) Then
                'The data source is managed by the parent - but make sure that we load the parent's data
                parentRecCtl.LoadData()
            End If
            ' Gets the parent record and assigns record to its respective field. 
            If IsNothing(parentRecCtl) OrElse IsNothing (parentRecCtl.DataSource) Then
                ' Without a parent record there is no applicant to attach to, so the save stops
                ' here and nothing is written.
                Throw New Exception(Page.GetResourceValue("Err:NoParentRecId", "JobApplicationSystem"))
            Else
                ' Link this employment record to the parent application's applicant before
                ' validating and reading UI values.
                Me.DataSource.ApplicantID = parentRecCtl.DataSource.ID0
            End If
            
            Validate()

            ' UI values are read after Validate and after ApplicantID is set.
            GetUIData()
            
            ' Save only when a value changed. Unchanged rows cause no database write.
            If DataSource.IsAnyValueChanged Then               
                DataSource.Save()
                ' Flag the containing table so it reloads its rows and shows the saved values.
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
                CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True                
                
            End If

            ' Set even when nothing was saved, so PreRender reloads and rebinds this row.
            DataChanged = True
            ResetData = True
        End Sub
   
   
        
        Public Overridable Sub GetUIData()
            GetDateStarted()
            GetEmployerLocation()
            GetEmployerName()
        End Sub
        
        Public Overridable Sub GetDateStarted()
        
        
        End Sub
        Public Overridable Sub GetEmployerLocation()
        
        
        End Sub
        Public Overridable Sub GetEmployerName()
        
        
        End Sub
        
        Public Overridable Function CreateWhereClause() As BaseClasses.Data.WhereClause
        
            Dim hasFiltersParent As Boolean = False
            Dim hasFiltersTable As Boolean = False
            Dim hasFiltersRow As Boolean = False
        
            ' By default return null, which translates to returning all the records.  The child class
            ' will override it.
        
            CreateWhereClause = Nothing
        End Function
        
        Public Overridable Sub Validate()
           
        End Sub
        
        Public Overridable Sub Delete()
            
            
            ' A new record has no stored key and nothing in the database to delete.
            If IsNewRecord Then
                Return
            End If
        
            ' RecordUniqueId holds the XML key written by DataBind.
            Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(RecordUniqueId)
            
            Business.BaseEmploymentHistoryTable.DeleteRecord(pkValue)
            
            ' Flag the containing table so the deleted row disappears on the next bind.
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).DataChanged = True
            CType(BaseClasses.Utils.MiscUtils.GetParentControlObject(Me, "EmploymentHistoryTableControl"), EmploymentHistoryTableControl).ResetData = True
      
        End Sub
        
         
        ' event handler for PreRender
        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        
            Try 
      
                ' The transaction covers RegisterPostback, LoadData and DataBind. The Finally
                ' block ends it even on the early return below.
                DBUtils.StartTransaction ()
                RegisterPostback()
                
                ' This code indicates that if the button is pressed and an error is found, the system should stop
                ' processing the page after each step
                If Page.ErrorOnPage Then
                    Return
                End If
            
                ' Proceeding only if neither a page refresh or a data change event has occurred
                    If Not Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData Then
            
                        LoadData()
                
                        DataBind()
                    End If
           
            Catch ex As Exception

            
                ' Report the error message to the end user
                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DBUtils.EndTransaction()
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
            
            ' This local shadows the property, so the property is set through Me.
            Dim IsNewRecord As String = CType(ViewState("IsNewRecord"), String)
            If IsNewRecord IsNot Nothing AndAlso IsNewRecord.Trim <> "" Then
                ' Parses the "True" or "False" text written by SaveViewState.
                Me.IsNewRecord = Boolean.Parse(IsNewRecord)
            End If
            
            Dim checkSumValue As String = CType(ViewState("CheckSum"), String)
            If checkSumValue IsNot Nothing AndAlso checkSumValue.Trim <> "" Then
                Me.CheckSum = checkSumValue
            End If
            

        End Sub

        Protected Overrides Function SaveViewState() As Object
            
            ' Values must be put in ViewState before MyBase.SaveViewState runs, or they are not
            ' persisted.
            ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
            
            ' CheckSum is carried across postbacks together with IsNewRecord.
            ViewState("CheckSum") = Me.CheckSum
            
            Return MyBase.SaveViewState()
        End Function
        
        
        Public Overridable Sub SetViewRowButton1()
        
        End Sub
             Public Overridable Sub ViewRowButton1_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
            
            ' {PK} is replaced with this row's key when ModifyRedirectURL evaluates the URL
            ' against this row's record.
            Dim url As String = "../EmploymentHistory/Show-EmploymentHistory-Mobile.aspx?EmploymentHistory={PK}"
            If Page.Request("RedirectStyle") <> ""
                url += "&RedirectStyle=" + Page.Request("RedirectStyle")
            End If

            Dim autoRedirectAtt As Boolean = True
            Dim expressionError As String = ""
            
            Try
                DbUtils.StartTransaction()
                ' Evaluate against this row's record first, then let the page evaluate what
                ' remains.
                url = ModifyRedirectURL(url, "", True)
                url = Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                ' On failure, roll back, skip the redirect and set ErrorOnPage so PreRender stops
                ' early.
                Page.RollBackTransaction(sender)
                
                autoRedirectAtt = False
                Page.ErrorOnPage = True

                ' Report the error message to the end user
                BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction()
            End Try
            If autoRedirectAtt Then
                ' Redirect only after the transaction has ended in Finally. Controls are kept in
                ' session for the next page.
                Page.ShouldSaveControlsToSession = True
                Page.Response.Redirect(url)
            End If
        End Sub
      
        Public Overridable Property PreviousUIData() As Hashtable
           
            Get
                Return Me._PreviousUIData
            End Get
            Set(ByVal value As Hashtable)
                Me._PreviousUIData = value
            End Set
            
        End Property
        Private _PreviousUIData As New Hashtable

        ' Property for storing the RecordUniqueId when a record is loaded based on a query string parameter.
        ' This is only done for a few special cases like a Master-Detail relationships.
        Public Property RecordUniqueId() As String 
            
            Get
                ' Kept in ViewState so the row's key survives postbacks and Delete can use it.
                Return CStr(Me.ViewState("BaseEmploymentHistoryTableControlRow_Rec"))
            End Get
            Set(ByVal value As String)
                Me.ViewState("BaseEmploymentHistoryTableControlRow_Rec") = value
            End Set
            
        End Property
        
        ' Gets or sets the DataSource based on the values in the HTML Elements on the webpage.
        ' The DataSource maps to an instance of database record based on the table/view that the
        ' control was designed upon.  The values in the HTML Elements is obtained from the DataSource
        Public Shadows Property DataSource() As EmploymentHistoryRecord
            
            Get
                Return CType(Me._DataSource, EmploymentHistoryRecord)
            End Get
            Set(ByVal value As EmploymentHistoryRecord)
                Me._DataSource = value
            End Set
            
        End Property

        
        
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set(ByVal Value As String)
                Me._checkSum = Value
            End Set
        End Property
        Private _checkSum As String

        '********************************************************************
        ' TotalPages	- The property stores the total number of pages of records 
        '		  for the object at any given size of view. The Web page or
        '		  control can change this value depending on how many 
        '		  rows should be displayed on a single view.These rows can be
        '		  divided into how many pages are needed to view all the rows.
        '
        '		  The main page or control and can set this property
        '********************************************************************

        Public Property TotalPages() As Integer
            Get
                Return Me._TotalPages
            End Get
            Set(ByVal value As Integer)
                Me._TotalPages = value
            End Set
        End Property
        Private _TotalPages As Integer
        
        '********************************************************************
        ' PageIndex 	- The property stores the current page that the object
        '		  is displaying at any given point of time. 
        '		  The value is between 0 and [Total Number of Pages - 1]
        '
        '		  The main page or control can set this  property
        '********************************************************************

        Public Property PageIndex() As Integer
            Get
                ' Return the page no
                return Me._PageIndex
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
        ''' The control is looked up again on every access.
        ''' </summary>
        Public ReadOnly Property DateStarted() As System.Web.UI.WebControls.Literal
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DateStarted"), System.Web.UI.WebControls.Literal)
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
        
        Public ReadOnly Property SelectRow2() As System.Web.UI.WebControls.CheckBox
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "SelectRow2"), System.Web.UI.WebControls.CheckBox)
            End Get
        End Property
        
        Public ReadOnly Property ViewRowButton1() As System.Web.UI.WebControls.ImageButton
            Get
                Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ViewRowButton1"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
        
    
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function
        
        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
        End Function
        
        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As Business.EmploymentHistoryRecord = Nothing
            Try
                ' A failure to get the record is ignored here. It matters only when the URL has a
                ' {…} placeholder.
                rec = GetRecord()
                ' do not remove the next catch block.
            Catch
            End Try
            ' A URL without braces is still evaluated with a Nothing record.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As Business.EmploymentHistoryRecord = Nothing
            Try
                rec = GetRecord()
                ' do not remove the next catch block.
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, False is passed on to the five-argument overload.
            If (includeSession) Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function
        
        Public Overridable Function GetRecord() As EmploymentHistoryRecord
            ' Prefer the bound record. Reload by RecordUniqueId only when nothing is bound, and
            ' return Nothing when neither exists.
            If DataSource IsNot Nothing Then
                Return DataSource
            End If
            If RecordUniqueId IsNot Nothing Then
                Return Business.BaseEmploymentHistoryTable.GetRecord(RecordUniqueId, True)
            End If
            return Nothing
        End Function

        Public Shadows ReadOnly Property Page() As BaseApplicationPage
            Get
                ' Throws if the hosting page does not derive from BaseApplicationPage.
                Return DirectCast(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
        
End Class

End Namespace
