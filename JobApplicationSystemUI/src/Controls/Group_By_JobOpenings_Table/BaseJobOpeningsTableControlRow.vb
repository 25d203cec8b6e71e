' Displays one job-opening record as a row of a grouped table, with delete, edit, expand and link
' buttons and a nested applications table beneath it. LoadData fetches the record named by
' RecordUniqueId, or starts a blank record when there is none, and DataBind then copies each field
' into its control before binding the nested table. PreRender reloads and rebinds inside a DbUtils
' transaction when the page is refreshed or when DataChanged or ResetData is set. SaveData and
' Delete set those same flags on the parent JobOpeningsTableControl so the whole table redraws.
' RecordUniqueId, IsNewRecord and CheckSum survive postbacks through view state, and redirect URLs
' with {...} tokens are filled from the current record.
Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Namespace Controls.Group_By_JobOpenings_Table

  ''' <summary>
  ''' Row control for the grouped job-openings table; the parent JobOpeningsTableControl is found by
  ''' id whenever this row needs to flag it for a refresh.
  ''' </summary>
  Public Class BaseJobOpeningsTableControlRow
    Inherits BaseApplicationRecordControl
    ''' <summary>
    ''' Delegate bound to this row's EvaluateFormula, so a data source can evaluate formulas in the
    ''' context of this row; the overload used is the one whose signature matches the delegate type.
    ''' </summary>
    Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula


#Region "Event Handlers"

    ''' <summary>
    ''' Empty Init hook; because it is wired with Handles, an override in a derived class still runs
    ''' on Init.
    ''' </summary>
    protected overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
    End Sub


    '-------------------------------------------------------------------------
    '    ~
    '    This is the event handler for the Load event.
    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

      ' The browser confirm returns false when the user cancels, which stops the postback so
      ' DeleteRowButton_Click never runs; the prompt text comes from the JobApplicationSystem
      ' resources.
      DeleteRowButton.Attributes.Add("onClick", "return (confirm(""" & Page.GetResourceValue("DeleteRecordConfirm", "JobApplicationSystem") & """));")

      ' Handlers are attached on every Load; ASP.NET raises postback click events after Load, so
      ' they are in place for the click of the current request.
      AddHandler DeleteRowButton.Click, AddressOf DeleteRowButton_Click
      AddHandler EditRowButton.Click, AddressOf EditRowButton_Click
      AddHandler ExpandRowButton.Click, AddressOf ExpandRowButton_Click
      AddHandler DepartmentID.Click, AddressOf DepartmentID_Click
      AddHandler JobPosition.Click, AddressOf JobPosition_Click
    End Sub


    ' Loads the data source of the row
    Public Overridable Sub LoadData()
      ' Creates a new instance of the DataSource
      '   Loads the instance with data when data is retrieved.
      If Not (RecordUniqueId Is Nothing) AndAlso RecordUniqueId.Trim() <> "" Then
        ' RecordUniqueId holds the record key as an XML string, written in DataBind from
        ' GetID().ToXmlString(), so it can be turned back into a lookup here.
        Me.DataSource = JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      Else
        ' A missing or blank id means a new row; the fresh record is not yet created, which makes
        ' DataBind leave IsNewRecord set to True.
        Me.DataSource = New JobOpeningsRecord()
      End If

    End Sub


    '-------------------------------------------------------------------------
    '    ~
    '    This method is called after the LoadData event to
    '    populate the user interface (UI) of the page with the data from  
    '    the database.  Here we call the SetControl methods to set the 
    '    value of each control from the data record.  The SetControl method 
    '    may get called again when the data of the record is changed in code.
    '    All the SetControl method should be able to handle the null 
    '    data as well.
    Overrides Public Sub DataBind()
      ' The base binding runs before session-held control values are cleared, and both run even
      ' when there is no data source.
      MyBase.DataBind()
      Me.ClearControlsFromSession()
      ' With no record, the field controls keep whatever text they already had.
      If Me.DataSource Is Nothing Then
        Return
      End If
      ' Call the Set methods for each controls on the panel
      Me.SetDepartmentID()
      Me.SetDepartmentIDLabel()
      Me.SetDescription()
      Me.SetDescriptionLabel()
      Me.SetExpirationDate()
      Me.SetExpirationDateLabel()
      Me.SetJobOpeningsTabContainer()
      Me.SetJobPosition()
      Me.SetJobPositionLabel()
      Me.SetOpenDate()
      Me.SetOpenDateLabel()
      Me.SetDeleteRowButton()
      Me.SetEditRowButton()
      Me.SetExpandRowButton()
      ' IsNewRecord starts as True and is cleared only for a record that already exists; that
      ' record's key is then written back to RecordUniqueId so later postbacks, Delete and
      ' GetRecord can find it again.
      Me.IsNewRecord = True
      If Me.DataSource.IsCreated Then
      
        Me.IsNewRecord = False
      
        If Not (Me.DataSource.GetID() Is Nothing) Then
          Me.RecordUniqueId = Me.DataSource.GetID().ToXmlString()
        End If
      End If
      Dim showDetail As Boolean
      showDetail = False

      ' The nested applications table is bound last, after this row's own fields and key have been
      ' set.
      Me.SetApplicationsTableControl()
    End Sub


    ''' <summary>
    ''' Shows the department either as a display-as text looked up for the foreign key or as the raw
    ''' key, and leaves the link tooltip ready for the Show-Departments redirect.
    ''' </summary>
    Public Overridable Sub SetDepartmentID()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DepartmentIDSpecified Then

        ' DepartmentID field may have a DisplayAsForeignKey options configured for it. We need to divert the call accordingly.
        Dim displayFieldText As String = ""
        ' The display-as lookup is tried only when the column is an expandable single-column
        ' foreign key and is also flagged to apply display-as.
        Dim isExpandableFkCo As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID)
        If isExpandableFkCo AndAlso JobApplicationSystem.Business.JobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
          displayFieldText = JobApplicationSystem.Business.JobOpeningsTable.GetDFKA(DataSource.DepartmentID.ToString(), JobApplicationSystem.Business.JobOpeningsTable.DepartmentID, Nothing)
          If (displayFieldText Is Nothing) Then   ' we have to display the foreign key - no search record is available
            displayFieldText = Me.DataSource.Format(JobApplicationSystem.Business.JobOpeningsTable.DepartmentID)
          End If
        Else
          ' if there is no applicable display as FK for a non-null FK, display the FK directly
          displayFieldText = Me.DataSource.DepartmentID.ToString()
        End If
        ' LinkButton text is written into the page as markup, so the lookup text is HTML-encoded
        ' here.
        Me.DepartmentID.Text = System.Web.HttpUtility.HtmlEncode(displayFieldText)
        ' The tooltip uses the text unencoded, with any <wbr/> break hints stripped out.
        Me.DepartmentID.ToolTip = "Go to " + displayFieldText.Replace("<wbr/>", "")
      
      Else
        ' No value on the record: the column's default value is formatted and shown instead.
        Me.DepartmentID.Text = JobOpeningsTable.DepartmentID.Format(JobOpeningsTable.DepartmentID.DefaultValue)
      End If
    End Sub


    ''' <summary>
    ''' Shows the description, shortened for long text. A 450-character value has plainTextLength
    ''' 450, so it is capped at 300, turned to plain text, HTML-encoded and put in a link showing
    ''' the first 300 characters plus "...", with the full text fetched on hover. A 120-character
    ''' value skips both length branches and is wrapped in a one-cell table as Format returned it.
    ''' </summary>
    Public Overridable Sub SetDescription()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.DescriptionSpecified Then

        ' To obtain the formatted value:
      
        Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.Description)

        If Not (formattedValue Is Nothing) Then
          ' maxLength must match the literal 300 used in the checks below; change them together.
          Dim maxLength As Integer = 300
      
          Dim actualLength As Integer
          ' Len returns 0 for an empty string. Such a value falls through to the short-text branch
          ' and is then replaced with &nbsp; below.
          actualLength = Len(formattedValue)
          ' plainTextLength keeps the original length, because actualLength is capped at 300 in
          ' the next step.
          Dim plainTextLength As Integer = actualLength
          ' Long text is reduced to plain text and encoded before it is cut, so the shortened
          ' preview never ends in the middle of an HTML tag.
          If (actualLength >= 300) Then
            actualLength = 300
            formattedValue = Utils.StringUtils.ConvertHTMLToPlainText(formattedValue)
            formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
          End If
          If plainTextLength >= maxLength Then
            ' The popup title defaults to the column name.
            Dim popupTitle As String = System.Web.HttpUtility.HtmlEncode(JobOpeningsTable.Description.Name)
            ' HtmlEncode leaves this literal unchanged, so the two strings are equal and
            ' popupTitle keeps the column name.
            If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
              popupTitle = System.Web.HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
            End If
            ' The hover handler passes the table type name, the URL-encoded record id (with
            ' backslashes doubled to survive the nested JavaScript string), the field name, the
            ' popup title and the Close caption to PageMethods.GetRecordFieldValue. Math.Min
            ' guards the Substring, because plain-text conversion and encoding can change the
            ' length.
            formattedValue = "<a onclick='gPersist=true;' class='truncatedText' onmouseout='detailRolloverPopupClose();' onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""JobApplicationSystem.Business.JobOpeningsTable, JobApplicationSystem.Business\"",\""" & System.Web.HttpUtility.UrlEncode(DataSource.GetID().ToString()).Replace("\", "\\\\") & "\"", \""Description\"", \""Description\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(popupTitle.Substring(0, popupTitle.Length)) & "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, Math.Min(actualLength, Len(formattedValue))))

            ' The ellipsis marks that only the first 300 characters are visible inside the link.
            If (actualLength = 300) Then
              formattedValue = formattedValue + "...</a>"
            Else
              formattedValue = formattedValue + "</a>"
              formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + formattedValue + "</td></tr></table>"
            End If
          
          Else
            If (actualLength = 300) Then
              formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, actualLength))
              formattedValue = formattedValue + "..."
            Else
              ' Short text is placed in a borderless one-cell table.
              formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" + formattedValue + "</td></tr></table>"
            End If
          End If
        
        End If
        ' If Format returned Nothing, Text becomes Nothing here and is replaced with &nbsp; below.
        Me.Description.Text = formattedValue
      
      Else
        ' No description on the record: the formatted column default is used instead.
        Me.Description.Text = JobOpeningsTable.Description.Format(JobOpeningsTable.Description.DefaultValue)
      End If
      If Me.Description.Text Is Nothing OrElse Me.Description.Text.Trim() = "" Then
        Me.Description.Text = "&nbsp;"
      End If
    End Sub

    ''' <summary>
    ''' Shows the expiration date as formatted by the record, HTML-encoded.
    ''' </summary>
    Public Overridable Sub SetExpirationDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.ExpirationDateSpecified Then

        Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.ExpirationDate)
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
    
        Me.ExpirationDate.Text = formattedValue
      
      Else
        ' A missing date falls back to the column's formatted default, which is not encoded.
        Me.ExpirationDate.Text = JobOpeningsTable.ExpirationDate.Format(JobOpeningsTable.ExpirationDate.DefaultValue)
      End If
      ' An empty value becomes &nbsp; so the table cell keeps its height.
      If Me.ExpirationDate.Text Is Nothing OrElse Me.ExpirationDate.Text.Trim() = "" Then
        Me.ExpirationDate.Text = "&nbsp;"
      End If
    End Sub

    ''' <summary>
    ''' Shows the job position the same way SetDepartmentID shows the department, for the
    ''' Show-Positions redirect.
    ''' </summary>
    Public Overridable Sub SetJobPosition()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.JobPositionSpecified Then

        ' JobPosition field may have a DisplayAsForeignKey options configured for it. We need to divert the call accordingly.
        Dim displayFieldText As String = ""
        ' The display-as lookup is tried only when the column is an expandable single-column
        ' foreign key and is also flagged to apply display-as.
        Dim isExpandableFkCo As Boolean = JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(JobApplicationSystem.Business.JobOpeningsTable.JobPosition)
        If isExpandableFkCo AndAlso JobApplicationSystem.Business.JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
          displayFieldText = JobApplicationSystem.Business.JobOpeningsTable.GetDFKA(DataSource.JobPosition.ToString(), JobApplicationSystem.Business.JobOpeningsTable.JobPosition, Nothing)
          If (displayFieldText Is Nothing) Then   ' we have to display the foreign key - no search record is available
            displayFieldText = Me.DataSource.Format(JobApplicationSystem.Business.JobOpeningsTable.JobPosition)
          End If
        Else
          ' if there is no applicable display as FK for a non-null FK, display the FK directly
          displayFieldText = Me.DataSource.JobPosition.ToString()
        End If
        ' LinkButton text is written into the page as markup, so the lookup text is HTML-encoded
        ' here.
        Me.JobPosition.Text = System.Web.HttpUtility.HtmlEncode(displayFieldText)
        ' The tooltip uses the text unencoded, with any <wbr/> break hints stripped out.
        Me.JobPosition.ToolTip = "Go to " + displayFieldText.Replace("<wbr/>", "")
      
      Else
        ' No value on the record: the column's default value is formatted and shown instead.
        Me.JobPosition.Text = JobOpeningsTable.JobPosition.Format(JobOpeningsTable.JobPosition.DefaultValue)
      End If
    End Sub

    ''' <summary>
    ''' Shows the open date as formatted by the record, HTML-encoded, using the same fallback rules
    ''' as SetExpirationDate.
    ''' </summary>
    Public Overridable Sub SetOpenDate()
      If Me.DataSource IsNot Nothing AndAlso Me.DataSource.OpenDateSpecified Then

        Dim formattedValue As String = Me.DataSource.Format(JobOpeningsTable.OpenDate)
        formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
    
        Me.OpenDate.Text = formattedValue
      
      Else
        Me.OpenDate.Text = JobOpeningsTable.OpenDate.Format(JobOpeningsTable.OpenDate.DefaultValue)
      End If
      ' An empty value becomes &nbsp; so the table cell keeps its height.
      If Me.OpenDate.Text Is Nothing OrElse Me.OpenDate.Text.Trim() = "" Then
        Me.OpenDate.Text = "&nbsp;"
      End If
    End Sub

  
    ''' <summary>
    ''' The label setters do nothing here, so labels keep the text from their markup; a derived
    ''' class can override them.
    ''' </summary>
    Public Overridable Sub SetDepartmentIDLabel()
    
    End Sub


    Public Overridable Sub SetDescriptionLabel()
    
    End Sub


    Public Overridable Sub SetExpirationDateLabel()
    
    End Sub


  
    ''' <summary>
    ''' The TabVisible URL value controls whether the tab container shows. "true" or "false" match
    ''' in any letter case; any other value or a missing one leaves its visibility as it is.
    ''' </summary>
    Public Overridable Sub SetJobOpeningsTabContainer()
    
      If EvaluateFormula("URL(""TabVisible"")").ToLower() = "true" Then
        MiscUtils.FindControlRecursively(Me, "JobOpeningsTabContainer").Visible = True
      ElseIf EvaluateFormula("URL(""TabVisible"")").ToLower() = "false" Then
        MiscUtils.FindControlRecursively(Me, "JobOpeningsTabContainer").Visible = False
      End If
    
    
    End Sub

  
    Public Overridable Sub SetJobPositionLabel()
    
    End Sub


    Public Overridable Sub SetOpenDateLabel()
    
    End Sub


    ''' <summary>
    ''' A hidden nested table is neither loaded nor bound, which saves its query on every bind.
    ''' </summary>
    Public Overridable Sub SetApplicationsTableControl()
      If Not(Me.ApplicationsTableControl.Visible) Then
      
        Return
      End If
      
      ' LoadData must come before DataBind so that the nested table binds fresh records.
      Me.ApplicationsTableControl.LoadData()
      Call Me.ApplicationsTableControl.DataBind()
    End Sub

    ''' <summary>
    ''' Core overload that every other EvaluateFormula overload calls. It reuses a given evaluator
    ''' or builds a new one, fills it with the variables, the record and this row as the calling
    ''' control, and returns the result as text; a Nothing result becomes "".
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
      If e Is Nothing Then
        e = New FormulaEvaluator(Nothing)
      End If
      ' Clearing first stops variables left from an earlier call on a reused evaluator from
      ' leaking into this formula.
      e.Variables.Clear()

      Dim resultObj As Object

      ' add variables for formula evaluation
      If variables IsNot Nothing Then
        ' Each given variable is copied into the evaluator; a duplicate key makes Add throw.
        Dim enumerator As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of String, Object)) = variables.GetEnumerator()
        While enumerator.MoveNext()
          e.Variables.Add(enumerator.Current.Key, enumerator.Current.Value)
        End While
      End If

      ' use the given record, or else the record of this row
      If dataSourceForEvaluate Is Nothing Then
        ' With no record given, the formula is evaluated against this row's own record.
        e.DataSource = Me.DataSource
      Else
        e.DataSource = dataSourceForEvaluate
      End If

      ' Define the calling control.
      e.CallingControl = Me

      ' The evaluator resolves field references against e.DataSource and can reach this row
      ' through CallingControl.
      resultObj = e.Evaluate(formula)
      If resultObj Is Nothing Then
        Return ""
      End If

      ' The format is applied only when the formula does not already contain "Format(", so a
      ' result is never formatted twice. For example, with a format given, "[OpenDate]" goes
      ' through BaseFormulaUtilsGEN.Format, while "Format([OpenDate], ...)" returns its own text.
      If Not String.IsNullOrEmpty(format) Then
        If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
          Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(resultObj, format)
        End If
      End If
      Return resultObj.ToString()
    End Function


    ''' <summary>
    ''' The shorter overloads fill in defaults: includeDS True unless given, no format, no
    ''' variables, and a new evaluator when none is passed.
    ''' </summary>
    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
      Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
    End Function

    Public Overloads Overridable Function EvaluateFormula(ByVal formula As String) As String
      Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
    End Function


    '-------------------------------------------------------------------------
    '    ~
    '    This method is called during a PostBack. A derived page can
    '    override this method to register a control for PostBack processing, 
    '    which is required if the control has batch-edit data. 
    '    Please refer [doc: IDS_JAS_LOADING_VALIDATING_SAVING_RECORD ] for detailed information.
    Overridable Public Sub RegisterPostback()
    
    End Sub


    '-------------------------------------------------------------------------
    '    ~
    '    'SaveData' loads the data source, validates the data,
    '    gets data from user interface (UI), saves the changed data, 
    '    and sets DataChanged to true so that the page will 
    '    be refreshed with the saved values
    Overridable Public Sub SaveData()
      ' The record is reloaded from RecordUniqueId first, so the save starts from a fresh copy of
      ' the stored record or from a new blank one.
      Me.LoadData()
      ' Validation runs before UI values are copied into the record; both steps are hooks for
      ' derived classes.
      Me.Validate()
      Me.GetUIData()
      ' Only save data to database if the data on the panel has been changed
      If Me.DataSource.IsAnyValueChanged Then
      
        ' The record is written only when some field changed, which avoids a database write when
        ' nothing was edited.
        Me.DataSource.Save()
        ' Flagging the parent table makes its PreRender reload, so the saved values show in every
        ' row.
        CType(Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
        CType(Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
      End If
      ' This row is flagged for reload even when nothing was saved.
      Me.DataChanged = True
      Me.ResetData = True
    
      ' The nested applications table saves its own rows after this row, whether or not this row
      ' changed.
      Dim ctl As ApplicationsTableControl = CType(Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl"), ApplicationsTableControl)
      ctl.SaveData()
    End Sub


    ' Get Methods for controls on the panel
    Public Overridable Sub GetUIData()
    
      ' Each Get method is meant to copy one control's value into the record; all are empty here,
      ' so a derived class must override them for edits to be saved.
      GetDepartmentID()
      GetDescription()
      GetExpirationDate()
      GetJobPosition()
      GetOpenDate()
    End Sub

  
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
  
    '-------------------------------------------------------------------------
    '    ~
    '    'CreateWhereClause' creates and returns the where clause based on 
    '    any filtering and sorting option user may have chosen.
    '    
    Overridable Public Function CreateWhereClause() As BaseClasses.Data.WhereClause
    
      ' By default, there's no extra criteria
      Dim hasFilterFromURL As Boolean = False
      Dim hasColumnFilter As Boolean = False
     
      ' No extra filter criteria are added for this row.
      Return Nothing
    End Function


    ''' <summary>
    ''' Empty validation hook; a derived class can throw here to stop SaveData before anything is
    ''' saved.
    ''' </summary>
    Public Overridable Sub Validate()
    
    End Sub
    
    
   
    '-------------------------------------------------------------------------
    '    ~
    '    This method deletes the current record from the database.
    Overridable Public Sub Delete()
      ' A row that was never saved has no stored key, so there is nothing to delete.
      If Me.IsNewRecord Then
      
        Return
      End If
      ' The XML key written in DataBind is parsed back into a KeyValue for the delete.
      Dim pk As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
      JobApplicationSystem.Business.JobOpeningsTable.DeleteRecord(pk)

      ' The parent table is flagged so that its PreRender reloads without the deleted row.
      CType(Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).DataChanged = True
      CType(Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl).ResetData = True
    End Sub

    ''' <summary>
    ''' Delayed reload: data is fetched at PreRender, after every click handler has run, so this row
    ''' shows changes made by other controls during the same request.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
      Try
        DbUtils.StartTransaction
        ' When an error is on the page, the reload is skipped so the error state and the user's
        ' input are left in place.
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
          ' Re-load the data if the data has changed or when the page is re-freshed
          ' If the data grid is inside an updatepanel, then this logic delays the update of the datagrid after the arguments have been initialized.
          ' The logic in this PreRender method calls LoadData and updates the data grid only when either one of these conditions is true:
          ' a) PageRefresh is required.
          ' b) Data is changed when some action (such as some other component which updates JobOpeningsTableControl) occurs.
          ' c) ResetData is called.
          ' In this case, LoadData is delayed until prerender event.
          ' The use of delay load for the datagrid and arguments solve the issue when the underlying datasource is changed by some other component
          ' and the change in the datasource should be visible in the datagrid.
          Me.LoadData()
          Me.DataBind()
        End If
        ' RegisterPostback runs on every PreRender, whether or not a reload happened.
        Me.RegisterPostback()
      Catch ex As Exception
        ' Any failure is shown to the user as a script alert instead of breaking the page render.
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        ' The transaction is ended in Finally, so it closes even when loading fails.
        DbUtils.EndTransaction
      End Try
    End Sub

    ''' <summary>
    ''' Session saving and clearing add nothing beyond the base behaviour; override these to keep
    ''' extra control values in session.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession()

  
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession()

  
    End Sub

    ''' <summary>
    ''' Restores IsNewRecord and CheckSum; a missing or blank view-state entry leaves the current
    ''' value as it is.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
      MyBase.LoadViewState(savedState)
     
      Dim isNewRecord As String = CType(ViewState("IsNewRecord"), String)
      If Not (isNewRecord Is Nothing) AndAlso isNewRecord.Trim <> "" Then
        ' Boolean.Parse reads back the "True" or "False" text written by SaveViewState.
        Me.IsNewRecord = Boolean.Parse(isNewRecord)
      End If
      Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
      If Not (myCheckSum Is Nothing) AndAlso myCheckSum.Trim <> "" Then
        Me.CheckSum = myCheckSum
      End If
    End Sub

    ''' <summary>
    ''' These values are put into ViewState before the base call serialises it; the reverse order
    ''' would leave them out of the saved state.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
      ViewState("CheckSum") = Me.CheckSum
      Return MyBase.SaveViewState()
    End Function
    ''' <summary>
    ''' CheckSum travels with the row in view state between requests.
    ''' </summary>
    Private _checkSum As String

    Public Overridable Property CheckSum() As String
      Get
        Return Me._checkSum
      End Get
      Set(Value As String)
        Me._checkSum = Value
      End Set
    End Property


    ''' <summary>
    ''' The button setters do nothing here; they are hooks for changing the buttons while the row
    ''' binds.
    ''' </summary>
    Public Overridable Sub SetDeleteRowButton()
      Return
    End Sub

    Public Overridable Sub SetEditRowButton()
      Return
    End Sub

    Public Overridable Sub SetExpandRowButton()
      Return
    End Sub

    ''' <summary>
    ''' TotalPages, PageIndex and DisplayLastPage are plain fields that are not in view state, so
    ''' they last only for the current request.
    ''' </summary>
    Private _TotalPages As Integer

    Public Property TotalPages() As Integer
      Get
        Return Me._TotalPages
      End Get
      Set(Value As Integer)
        Me._TotalPages = Value
      End Set
    End Property

    Private _PageIndex As Integer

    Public Property PageIndex() As Integer
      Get
        Return Me._PageIndex
      End Get
      Set(Value As Integer)
        Me._PageIndex = Value
      End Set
    End Property

    Private _DisplayLastPage As Boolean

    Public Property DisplayLastPage() As Boolean
      Get
        Return Me._DisplayLastPage
      End Get
      Set(Value As Boolean)
        Me._DisplayLastPage = Value
      End Set
    End Property

#End Region

#Region "Event Handler Delegates"


    ''' <summary>
    ''' Deletes this row's record inside a transaction and commits through the page. On failure it
    ''' rolls back, sets ErrorOnPage so PreRender skips the reload, and shows the message as an
    ''' alert.
    ''' </summary>
    Public Overridable Sub DeleteRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
      
        DbUtils.StartTransaction
        ' When the page reports a refresh, the delete is skipped so that resubmitting the same
        ' request does not delete again.
        If Not Me.Page.IsPageRefresh Then
        
          Me.Delete()
        End If
        Me.Page.CommitTransaction(sender)
    
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        Me.Page.ErrorOnPage = True
      
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
    End Sub


    ''' <summary>
    ''' Opens the edit page for this record; the {JobOpeningsTableControlRow:PK} token is filled
    ''' with the record key when the URL is expanded.
    ''' </summary>
    Public Overridable Sub EditRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      
      Dim url As String = "../JobOpenings/Edit-JobOpenings.aspx?JobOpenings={JobOpeningsTableControlRow:PK}"
      ' Any RedirectStyle value on the current request is passed on to the target page.
      If Me.Page.Request("RedirectStyle") <> "" Then
        url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      
      Dim shouldRedirect As Boolean = True
      Dim errorMessage As String = ""
      Try
      
        DbUtils.StartTransaction
        ' The row expands its own tokens first with encryption on; the page then expands any that
        ' remain.
        url = Me.ModifyRedirectUrl(url, "",True)
        url = Me.Page.ModifyRedirectUrl(url, "",True)
        
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True
      
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
      ' The redirect sits outside the Try, so the ThreadAbortException that Response.Redirect
      ' raises to end the response is not caught by the handler above, and it happens only after
      ' the transaction has ended.
      If (shouldRedirect) Then
      
        ' Control values are kept in session so this page can restore them when the user returns.
        Me.Page.ShouldSaveControlsToSession = true
        Me.Page.Response.Redirect(url)
      End If
    End Sub

    ''' <summary>
    ''' Toggles the detail row only for the clicked row, then sets every row's icon to match its own
    ''' detail-row visibility. For example, with three rows and the second clicked, only the second
    ''' detail row flips, but all three icons are set again.
    ''' </summary>
    Public Overridable Sub ExpandRowButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
      Try
        Dim ctl As JobOpeningsTableControl = CType(Utils.MiscUtils.GetParentControlObject(Me, "JobOpeningsTableControl"), JobOpeningsTableControl)
        Dim recCtls() As JobOpeningsTableControlRow = ctl.GetRecordControls()
      
        Dim i As Integer
        For i = 0 To recCtls.Length - 1
          Dim ctl1 As JobOpeningsTableControlRow = recCtls(i)
          Dim subCtl As Control = Utils.MiscUtils.FindControlRecursively(ctl1, "JobOpeningsTableControlAltRow")
          If (Not subCtl Is Nothing) Then
            ' Only the row whose expand button raised the click changes visibility.
            If sender Is ctl1.ExpandRowButton Then
              subCtl.Visible = Not subCtl.Visible
            End If
            If (subCtl.Visible) Then
              ctl1.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow.gif"
              ctl1.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over.gif'")
              ctl1.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow.gif'")
            Else
              ctl1.ExpandRowButton.ImageUrl = "../Images/icon_expandcollapserow2.gif"
              ctl1.ExpandRowButton.Attributes.Add("onmouseover", "this.src='../Images/icon_expandcollapserow_over2.gif'")
              ctl1.ExpandRowButton.Attributes.Add("onmouseout", "this.src='../Images/icon_expandcollapserow2.gif'")
            End If
          Else
            ' A row without a JobOpeningsTableControlAltRow sends the user to the page that
            ' configures collapse/expand buttons.
            Me.Page.Response.Redirect("../Shared/ConfigureCollapseExpandRowBtn.aspx")
          End If
        Next
      Catch ex As Exception
        Me.Page.ErrorOnPage = True
      
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
      End Try
    End Sub

    
    ''' <summary>
    ''' Opens the department record this opening points to; the FK:DepartmentsJobOpenings token is
    ''' filled from this row's foreign key. Errors and the redirect are handled as in
    ''' EditRowButton_Click.
    ''' </summary>
    Public Overridable Sub DepartmentID_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      Dim url As String = "../Departments/Show-Departments.aspx?Departments={JobOpeningsTableControlRow:FK:DepartmentsJobOpenings}"
      If Me.Page.Request("RedirectStyle") <> "" Then
        url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      
      Dim shouldRedirect As Boolean = True
      Dim errorMessage As String = ""
      Try
      
        DbUtils.StartTransaction
        url = Me.ModifyRedirectUrl(url, "",True)
        url = Me.Page.ModifyRedirectUrl(url, "",True)
        
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True
      
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
      If (shouldRedirect) Then
      
        Me.Page.ShouldSaveControlsToSession = true
        Me.Page.Response.Redirect(url)
      End If
    End Sub

    
    ''' <summary>
    ''' Opens the position record this opening points to through the FK:PositionsJobOpenings token,
    ''' with the same error and redirect handling as the other links.
    ''' </summary>
    Public Overridable Sub JobPosition_Click(ByVal sender As Object, ByVal args As EventArgs)
      
      Dim url As String = "../Positions/Show-Positions.aspx?Positions={JobOpeningsTableControlRow:FK:PositionsJobOpenings}"
      If Me.Page.Request("RedirectStyle") <> "" Then
        url = url & "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
      End If
      
      Dim shouldRedirect As Boolean = True
      Dim errorMessage As String = ""
      Try
      
        DbUtils.StartTransaction
        url = Me.ModifyRedirectUrl(url, "",True)
        url = Me.Page.ModifyRedirectUrl(url, "",True)
        
      Catch ex As Exception
        Me.Page.RollBackTransaction(sender)
        shouldRedirect = False
        Me.Page.ErrorOnPage = True
      
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
      Finally
        DbUtils.EndTransaction
      End Try
      If (shouldRedirect) Then
      
        Me.Page.ShouldSaveControlsToSession = true
        Me.Page.Response.Redirect(url)
      End If
    End Sub

    

#End Region

  
#Region "Base Class Supplimental Code"

    '-------------------------------------------------------------------------
    '    ~
    '    Private member to hold the 'PreviousUIData' property.
    Private _PreviousUIData As New Hashtable()

#End Region

#Region "Public Properties"


    '-------------------------------------------------------------------------
    '    ~
    '   Records the previous state of the row. This information is used to get
    '   around a Drop Down control problem.  In ASP.NET, the drop down items
    '   need to be loaded in order to set a value.  If the drop down values
    '   are loaded before the value is set, then you have to load the entire
    '   table.  This is a problem if the foreign key has 50,000 values.
    '   
    '   'PreviousUIData' is a Hashtable structure that contains the name 
    '   of the control and the value.  For example, PreviousUIData("CityDropDownList")
    '   returns the value of the CityDropDownList from the previous state
    '   of the row.
    Public Overridable Property PreviousUIData() As Hashtable
      Get
        Return Me._PreviousUIData
      End Get
      Set(ByVal value As Hashtable)
        Me._PreviousUIData = value
      End Set
    End Property ' PreviousUIData

    
    '-------------------------------------------------------------------------
    '    ~
    Public Property RecordUniqueId() As String
      Get
        ' Kept in ViewState under a key specific to this row, so the record id survives postbacks;
        ' it is Nothing until it has been set.
        Return CType(Me.ViewState("BaseJobOpeningsTableControlRow_Rec"), String)
      End Get
      Set(ByVal value As String)
        Me.ViewState("BaseJobOpeningsTableControlRow_Rec") = value
      End Set
    End Property
      
    
    '-------------------------------------------------------------------------
    '    ~
    '    Provides strongly typed access to the DataSource.
    Public Shadows Property DataSource() As JobOpeningsRecord
      Get
        ' Typed view of the base _DataSource field; any record stored there must be a
        ' JobOpeningsRecord or this cast fails.
        Return CType(Me._DataSource, JobOpeningsRecord)
      End Get
      Set(ByVal value As JobOpeningsRecord)
        Me._DataSource = value
      End Set
    End Property
    
#End Region

#Region "Public Event Handler Properties"

 
    ''' <summary>
    ''' This property and the control properties below search this row's control tree by id on every
    ''' call; nothing is cached, and a missing control gives Nothing.
    ''' </summary>
    Public ReadOnly Property ApplicationsTableControl() As ApplicationsTableControl
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ApplicationsTableControl"), ApplicationsTableControl)
      End Get
    End Property
    
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property DeleteRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DeleteRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property DepartmentID() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property Description() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Description"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DescriptionLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property EditRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "EditRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property ExpandRowButton() As System.Web.UI.WebControls.ImageButton
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ExpandRowButton"), System.Web.UI.WebControls.ImageButton)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property ExpirationDateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property JobOpeningsTabContainer() As AjaxControlToolkit.TabContainer
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsTabContainer"), AjaxControlToolkit.TabContainer)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property JobPosition() As System.Web.UI.WebControls.LinkButton
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"), System.Web.UI.WebControls.LinkButton)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property JobPositionLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "JobPositionLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
    '-------------------------------------------------------------------------
   
  
    Public ReadOnly Property OpenDateLabel() As System.Web.UI.WebControls.Literal
      Get
        Return CType(Utils.MiscUtils.FindControlRecursively(Me, "OpenDateLabel"), System.Web.UI.WebControls.Literal)
      End Get
    End Property
      
    
#End Region
  
#Region "Helper Properties"
   
  
    ''' <summary>
    ''' Typed view of the hosting page, used for resources, transactions and redirects.
    ''' </summary>
    Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
        Return CType(MyBase.Page, BaseApplicationPage)
      End Get
    End Property
      

#End Region

#Region "Helper Functions"
   
  
    ''' <summary>
    ''' URL tokens are expanded by the page with this row passed in, so
    ''' {JobOpeningsTableControlRow:...} tokens read this row's record.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean) As String
      Return Me.Page.EvaluateExpressions(url, arg,bEncrypt, Me)
    End Function

    ''' <summary>
    ''' The four-argument form goes through this row's EvaluateExpressions, which can leave session
    ''' values out.
    ''' </summary>
    Public Overrides Overloads Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt as Boolean, ByVal includeSession As Boolean) As String
      Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
    End Function

    ''' <summary>
    ''' Failures while fetching the record are ignored here; a record is required only when the URL
    ''' has a "{" token. For example, "../Shared/X.aspx" still expands with no record, while a URL
    ''' with {JobOpeningsTableControlRow:PK} throws the resource error message.
    ''' </summary>
    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String,ByVal bEncrypt as Boolean) As String
      Dim currentRecord As JobOpeningsRecord = Nothing
      Try
        currentRecord = Me.GetRecord()
      Catch 
      End Try
      
      If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem") ) 
      End If
      Return Me.EvaluateExpressions(url, arg, currentRecord,bEncrypt)
    End Function

    Public Overrides Overloads Function EvaluateExpressions(ByVal url As String, ByVal arg As String,ByVal bEncrypt as Boolean, ByVal includeSession As Boolean) As String
      Dim currentRecord As JobOpeningsRecord = Nothing
      Try
        currentRecord = Me.GetRecord()
      Catch 
      End Try
      
      If currentRecord Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem") ) 
      End If
      ' When includeSession is False, the five-argument overload is called with False so that
      ' session values are not used in the expansion.
      If includeSession Then
        Return Me.EvaluateExpressions(url, arg, currentRecord, bEncrypt)
      Else
        Return Me.EvaluateExpressions(url, arg, currentRecord, bEncrypt, False)
      End If
    End Function

    ''' <summary>
    ''' Returns the loaded record when there is one, or fetches it by RecordUniqueId; with neither
    ''' available it throws the resource error message.
    ''' </summary>
    Public Overridable Function GetRecord() As JobOpeningsRecord
      If (Not Me.DataSource Is Nothing) Then
        Return Me.DataSource
      End If
      If (Not Me.RecordUniqueId Is Nothing) Then
        Return JobApplicationSystem.Business.JobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem")) 
    End Function

#End Region

  End Class ' BaseJobOpeningsTableControlRow

    

  
End Namespace
