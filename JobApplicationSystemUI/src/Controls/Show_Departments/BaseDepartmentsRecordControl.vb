#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data

#End Region

  
Namespace Controls.Show_Departments
  
' Base class for the DepartmentsRecordControl control on the Show_Departments page.
' Do not modify this class. Instead override any method in DepartmentsRecordControl.
Public Class BaseDepartmentsRecordControl
        Inherits BaseApplicationRecordControl
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate
  
        Public Sub New()
            ' The delegate binds to the overload matching its signature. An override of that
            ' overload in a derived class is what gets called through it.
            Me.EvaluateFormulaDelegate = AddressOf Me.EvaluateFormula
        End Sub

#Region "Event Handlers"

        ' Attach event handlers to events.
        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) _
                 Handles MyBase.Init
        End Sub
    
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                 Handles MyBase.Load
            ' Handlers are not persisted between requests, so this runs on every Load. Postback
            ' click events are raised after Load, so the handler is in place in time.
            AddHandler Me.DialogEditButton.Click, AddressOf DialogEditButton_Click
        End Sub
    
#End Region

#Region "Page Event Handlers"

        Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) _
                 Handles MyBase.PreRender
            Try
                ' The Finally always ends the transaction. An exception is shown as a browser
                ' alert and is not rethrown.
                DbUtils.StartTransaction
                
                Me.RegisterPostback

                
                ' Reload happens only on refresh, after a save (DataChanged or ResetData), or when
                ' requested. If ErrorOnPage is set, controls keep their current state.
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
    
#End Region
  
#Region "Custom Methods and Properties"

        Protected Overrides Sub SaveControlsToSession()
            ' Call the base method just in case it is doing something.
            MyBase.SaveControlsToSession
        End Sub

        Protected Overrides Sub ClearControlsFromSession()
            ' Call the base method just in case it is doing something.
            MyBase.ClearControlsFromSession()
        End Sub

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            MyBase.LoadViewState(savedState)
            Dim isNewRecord As String = CType(Me.ViewState("IsNewRecord"), String)
            If isNewRecord IsNot Nothing AndAlso isNewRecord.Trim <> "" Then
                ' SaveViewState writes Boolean.ToString, i.e. "True" or "False". Boolean.Parse
                ' throws on any other text, and blank entries leave IsNewRecord unchanged.
                Me.IsNewRecord = Boolean.Parse(isNewRecord)
            End If
            Dim CheckSum As String = CType(Me.ViewState("CheckSum"), String)
            If CheckSum IsNot Nothing AndAlso CheckSum.Trim <> "" Then
                Me.CheckSum = CheckSum
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            ' These ViewState entries must be written before MyBase.SaveViewState runs. Entries
            ' set after that call are not in the returned state and would be lost on postback.
            Me.ViewState("IsNewRecord") = Me.IsNewRecord.ToString
            Me.ViewState("CheckSum") = Me.CheckSum
            Return MyBase.SaveViewState
        End Function

        Public Overridable Sub SetDialogEditButton()
        End Sub

        Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, _
                 ByVal args As ImageClickEventArgs)
            ' {PK} is filled in by the ModifyRedirectUrl calls below. If no record can be found,
            ' EvaluateExpressions throws and no redirect happens.
            Dim url As String = "../Departments/Edit-Departments.aspx?Departments={PK}"
            If Not (Me.Page.Request("RedirectStyle") = "") Then
                url = url & "&RedirectStyle=" + Me.Page.Request("RedirectStyle")
            End If
            Dim shouldRedirect As Boolean = True
            Dim errorMessage As String = ""
            Try
                DbUtils.StartTransaction
                ' The control pass runs first, so {PK} resolves against this control's record
                ' before the page-level pass.
                url = Me.ModifyRedirectUrl(url, "", True)
                url = Me.Page.ModifyRedirectUrl(url, "", True)
            Catch ex As Exception
                ' After a rollback, ErrorOnPage also stops the PreRender reload, so the alert and
                ' the current values remain.
                Me.Page.RollBackTransaction(sender)
                shouldRedirect = false
                Me.Page.ErrorOnPage = True

                Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
                DbUtils.EndTransaction
            End Try
            ' The redirect comes after Finally, so the transaction is already ended. The
            ' ThreadAbortException that Response.Redirect(url) raises is also not caught by the
            ' Catch above.
            If shouldRedirect Then
                Me.Page.ShouldSaveControlsToSession = True
                Me.Page.Response.Redirect(url)
            End If
        End Sub

        Public Overridable Sub LoadData()
            ' Once a record has been bound, its key is in ViewState. This branch then loads by
            ' that key and skips the query-string where clause.
            If ((Not (Me.RecordUniqueId) Is Nothing) AndAlso (Not (Me.RecordUniqueId.Trim = ""))) Then

                ' Load from database
                Me.DataSource = DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            
                Return
            End If
            
            
            Dim currPanel As Panel
            
              
            Dim joinResultDS As DepartmentsRecord()
            
            Dim wc As WhereClause = CreateWhereClause()
            
            currPanel = CType(Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)
            If Not (currPanel) Is Nothing Then
                currPanel.Visible = True
            End If
            ' An overriding CreateWhereClause may return Nothing or turn RunQuery off. The control
            ' then binds an empty record and hides the panel.
            If (wc Is Nothing OrElse (Not wc.RunQuery)) Then
                Me.DataSource = New DepartmentsRecord()
                If Not (currPanel) Is Nothing Then
                    currPanel.Visible = False
                End If
                Return
            End If
            
            ' Retrieve 2 records in case expression column is the primary key.
            joinResultDS = DepartmentsTable.GetRecords(wc, Nothing, 0, 2)
                            
            ' When nothing matches, DataSource is left as it was. If it is Nothing, DataBind
            ' returns before setting any field.
            If (joinResultDS.Length = 0) Then
                wc.RunQuery = False
                If Not (currPanel) Is Nothing Then
                    currPanel.Visible = False
                End If
            Else
                ' Only the first of up to two rows is used. It is fetched again by its own key, so
                ' the bound record comes from GetRecord, not from the query result.
                Me.DataSource = DepartmentsTable.GetRecord(joinResultDS(0).GetID.ToXmlString, True)
            End If
        End Sub

        ' Populate the UI controls using the DataSource
        Public Overrides Sub DataBind()
            ' The DataBind method binds all the 'Field'-associated UI controls to the corresponding data
            ' from the record (DataSource, current record). Two steps are followed for each control:
            '  1. The record data is formatted using the column format string and HTML-encoded, if configured
            ' in the Formatting section of the column definition the tableGen.xml.
            '  2. If the control is bound to a column, the formatted data is assigned to the corresponding
            ' column property, e.g. a TextBox is assigned to the Text property. In all cases, the formatted
            ' data is assigned to the Text property of the control.
            MyBase.DataBind

            ' You can find the control definition in the associated content page (Show-Departments.aspx).
            Me.ClearControlsFromSession

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

        
            Me.SetName

        
            Me.SetNameLabel

        
            Me.SetPhoto

        
            Me.SetPhotoLabel

        
            Me.SetDialogEditButton

        
            Me.IsNewRecord = True
            If DataSource.IsCreated Then

                Me.IsNewRecord = False
                    If (Not DataSource.GetID Is Nothing) Then
                        ' RecordUniqueId goes into ViewState, so on the next postback LoadData
                        ' takes the direct-lookup branch and does not read the query string again.
                        Me.RecordUniqueId = DataSource.GetID.ToXmlString()
                    End If
            
            End If
            
            
            Dim errorMessage As Boolean = False
            
            
        End Sub

        Public Overridable Sub SetName()
            ' You can find the control definition in the associated content page (Show-Departments.aspx).
        
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.NameSpecified) Then
                Dim formattedData As [String] = Me.DataSource.Format(JobApplicationSystem.Business.DepartmentsTable.Name)
                ' Literal renders Text as-is, so the formatted value is HTML-encoded first.
                formattedData = System.Web.HttpUtility.HtmlEncode(formattedData)
                Me.Name.Text = formattedData
            Else
                ' Set default value, if any, from the table definition.
                Me.Name.Text = JobApplicationSystem.Business.DepartmentsTable.Name.Format(JobApplicationSystem.Business.DepartmentsTable.Name.DefaultValue)
            End If
            
        
            ' The &nbsp; is assigned after encoding so it stays a real non-breaking space and
            ' keeps the cell from collapsing when empty.
            If ((Me.Name.Text Is Nothing) OrElse (Me.Name.Text.Trim = "")) Then
                Me.Name.Text = "&nbsp;"
            End If
          
        End Sub

        Public Overridable Sub SetPhoto()
            ' You can find the control definition in the associated content page (Show-Departments.aspx).
                
            If (Not Me.DataSource Is Nothing) AndAlso (Me.DataSource.PhotoSpecified) Then
                Me.Photo.Attributes.Add("onclick", "gPersist=true;")
                Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                Dim picFileName As String = System.Web.HttpUtility.HtmlEncode(JobApplicationSystem.Business.DepartmentsTable.Photo.Name)
                
							If Not System.Web.HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
								picFileName = System.Web.HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
							End If
            
                ' The table name, record ID and column name are each encrypted before going into
                ' the script. The ID is URL-encoded first, and the popup call is delayed by 500
                ' ms.
                Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);delayRolloverPopup(""PageMethods.GetImage(\""" & Page.Encrypt("Departments", True) & "\"", \""" & Page.Encrypt(System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString), True) & "\"", \""" & Page.Encrypt("Photo", True) & "\"", \""" & Utils.NetUtils.EncodeStringForHtmlDisplay(picFileName.Substring(0, picFileName.Length)) & "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")
                Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(JobApplicationSystem.Business.DepartmentsTable.Photo, Page.Encrypt("Departments", True), Page.Encrypt("Photo", True), Page.Encrypt(Me.DataSource.GetID.ToXmlString, True), 100)
                Me.Photo.Visible = True

            Else
                ' Without a photo the image is hidden and none of the rollover handlers are
                ' attached.
                Me.Photo.Visible = False
                
            End If
        End Sub

        Public Overridable Sub SetNameLabel()
            ' You can find the control definition in the associated content page (Show-Departments.aspx).
        End Sub

        Public Overridable Sub SetPhotoLabel()
            ' You can find the control definition in the associated content page (Show-Departments.aspx).
        End Sub

        ' Reset UI data cache
        Public Overridable Sub ResetControl()
          
        End Sub
      
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
            If (e Is Nothing) Then
                e = New FormulaEvaluator(Nothing)
            End If
            ' Variables are cleared even on an evaluator passed in by the caller, so only the
            ' given dictionary is visible during evaluation.
            e.Variables.Clear()
            If (Not variables Is Nothing) Then
                Dim iter As IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
                Do While iter.MoveNext
                    e.Variables.Add(iter.Current.Key, iter.Current.Value)
                Loop
            End If

            ' if the dataSourceForEvaluate is null, use the "default" datasource for this control
            ' Use the default datasource (for this control) to do the evaluation
            If (dataSourceForEvaluate Is Nothing) Then
                ' When no record is passed, formulas are evaluated against this control's own
                ' DataSource.
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If
            
            ' specify the current control as the CallingControl in the formula evaluator
            e.CallingControl = Me
            Dim fval As Object = e.Evaluate(formula)
            
            ' A Nothing result becomes an empty string, never Nothing.
            If (fval Is Nothing) Then
                Return ""
            End If
            
            If (Not String.IsNullOrEmpty(format)) Then
                ' The format is skipped when the formula already contains "Format(", matched
                ' case-sensitively. For example, formula "Format(X, ...)" with format "c" returns
                ' fval.ToString unchanged.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtilsGEN.Format(fval, format)
                End If
            End If
        
            Return fval.ToString()
        End Function

        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
                    ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
                    ByVal variables As IDictionary(Of String, Object)) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return Me.EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
        End Function
    
        ' Evaluate a formula expression
        Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return Me.EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
        End Function
    
        ' There is no data to load into this control. This method is just kept for consistancy
        Public Overridable Sub RegisterPostback
        End Sub

        Public Overridable Sub SaveData()
            ' The record is reloaded first. If it cannot be found, the panel is hidden and nothing
            ' is saved.
            Me.LoadData()
       
            Dim recControl As Panel = CType(Utils.MiscUtils.FindControlRecursively(Me, "DepartmentsRecordControlPanel"), Panel)
            If Not (IsNothing(recControl)) AndAlso (Not (recControl.Visible)) Then 
                Return
            End If
            
            If IsNothing(Me.DataSource) Then
                Return
            End If

            ' Validate runs before GetUIData, so it sees the record as loaded, before any UI
            ' values are copied in.
            Me.Validate()

            Me.GetUIData()
            If Me.DataSource.IsAnyValueChanged Then
                
                  Me.DataSource.Save
            End If
            ' setting the DataChanged to TRUE results in the page being refreshed with the
            ' latest data from the database. This happens in PreRender event based on the current sort,
            ' search and filter criteria.
            Me.DataChanged = True
            ' These flags make PreRender reload and rebind from the database after the save.
            Me.ResetData = True
        End Sub

        Public Overridable Sub GetUIData()
            Me.GetName

        End Sub

        Public Overridable Sub GetName()
            ' There is no UI control on the page to get data from.
        End Sub

        Public Overridable Function CreateWhereClause() As WhereClause

            CreateWhereClause = Nothing
            Dim wc As WhereClause
            Dim needToProcess As Boolean
                
            needToProcess = False
            ' Declare a boolean variable, SearchColumnfound, to track search against a table column.
            Dim SearchColumnFound As Boolean = False
            ' Initialize the InnerFilter property of the DepartmentsTable
            ' This is the primary filter on the subpage
            DepartmentsTable.Instance.InnerFilter = Nothing
            wc = New WhereClause()

            ' There is no Parent Table, simply read in Query String value and return

            Dim selectedVal As String = Nothing
            ' The Departments query value is decrypted before use. A missing or blank value
            ' throws, and PreRender shows the message as an alert, with {URL} replaced by
            ' "Departments".
            selectedVal = Me.Page.Decrypt(Me.Page.Request.QueryString("Departments"))
            If selectedVal Is Nothing OrElse selectedVal.Trim = "" Then
                Throw New Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Departments"))
            End If
            System.Web.HttpContext.Current.Session("QueryString in Show-Departments") = selectedVal
            ' Either an XML key or a bare ID0 value is accepted. Both become one equality
            ' condition on ID0.
            If (BaseClasses.Data.KeyValue.IsXmlKey(selectedVal)) Then
                Dim pkValue As BaseClasses.Data.KeyValue = BaseClasses.Data.KeyValue.XmlToKey(selectedVal)
                wc.iAND(JobApplicationSystem.Business.DepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobApplicationSystem.Business.DepartmentsTable.ID0))
            Else
                wc.iAND(JobApplicationSystem.Business.DepartmentsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, selectedVal)
            End If
            Return wc
        End Function

        Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
            CreateWhereClause = Nothing
            Dim wc As WhereClause
              
            ' Set the DepartmentsTable.InnerFilter property to nothing.
            DepartmentsTable.Instance.InnerFilter = Nothing
            wc = New WhereClause()
            ' Declare boolean variables to track search against table columns.
            Dim SearchColumnFound As Boolean = False
            Dim booleanSearchFieldFound As Boolean = False
     
            Dim path As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            ' Generates Where Clause object and returns to the calling function.
            Return wc
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
            ' pass false as default to keep previous behavior
            Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False) 
        End Function

        Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean

            ' Both strings are stripped before any position is computed, so every index below
            ' refers to the plain-text form.
            If stripHTML Then
                prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
                resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
            End If
            ' strPos is -1 when the prefix is absent, 0 when resultItem starts with it, and
            ' otherwise the index of its first match, compared case-insensitively in the current
            ' culture.
            Dim strPos As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
            Dim foundString As String = ""
            Dim strIndex As Integer
            Dim reg As System.Text.RegularExpressions.Regex
            Dim regTwo As System.Text.RegularExpressions.Regex
            ' noSearch is used to flag words "WordsStartingWithSearchString" option.
            Dim noSearch As Boolean = False
            Dim beginMatch As Integer
            Dim endMatch As Integer
            Dim finalMatch As Integer
            Dim regSpace As System.Text.RegularExpressions.Regex
            Dim windowMidPoint As Integer
            Dim regSpaceBuffer As System.Text.RegularExpressions.Regex
            Dim regMainBuffer As System.Text.RegularExpressions.Regex
            Dim windowStartSpace As Integer
            Dim doesContainMatch As Boolean = False
            If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") _
                            And strPos <> 0) Then
                ' The separators are concatenated as regex pattern text. The prefix is escaped, so
                ' characters with regex meaning in it are matched as literal text.
                reg = New System.Text.RegularExpressions.Regex((AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If (reg.IsMatch(resultItem)) Then
                    strPos = reg.Match(resultItem).Index
                    noSearch = True
                End If

                ' Special case where search term is at the beginning of the string
                If (strPos >= 0 AndAlso resultItem.Chars(strPos).ToString <> " ") Then
  
                    regTwo = New System.Text.RegularExpressions.Regex(("\S*" + (AutoTypeAheadWordSeparators + System.Text.RegularExpressions.Regex.Escape(prefixText))), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    If (regTwo.IsMatch(resultItem)) Then
                        strPos = regTwo.Match(resultItem).Index
                        noSearch = True
                    End If

                End If
            End If
           
            If ((strPos = 0) _
                        Or (noSearch Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring"))) Then
                ' search term was found, display
                If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                    ' The string to be displayed will be found at the beginning of the string
                    ' Find the end of the sentence beginning with the ISD string
                                    Dim regThree As New System.Text.RegularExpressions.Regex("\S*" + System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                        ' Special case anywhereinstring -
                                                ' The found string might not be at the beginning of a word
                        ' The purpose of the string is to display text at a point of interest.
                        ' The display begins at the beginning of the string. If the ISD is in the 
                        ' middle of the word, then re-define the start position of the text
                        If (regThree.IsMatch(resultItem)) Then
                            strPos = regThree.Match(resultItem).Index
                            noSearch = True
                        End If
                    End If

                    ' The tail from strPos is taken whole when it fits. For example, length 30,
                    ' strPos 12 and columnLength 20 leave 18 characters, which is at most 20, so
                    ' Substring(12) is used.
                    If (((Len(resultItem) - strPos) <= columnLength)) Then
                        ' only two cases - ISD is at the beginning of the string (strPos = 0)
                        ' or ISD is in the middle of the string (strPos > 0)
                        If (strPos = 0) Then
                            foundString = resultItem
                        Else
                            foundString = resultItem.Substring(strPos)
                        End If
                    Else
                        ' Text to be displayed is whatever fits into the text box
                        ' Pick the string starting at the ISD -
                        foundString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, strPos, (strPos + columnLength), BaseClasses.Utils.StringUtils.Direction.Forward)
                    End If
                    ' Other two options
                    
                Else
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                        ' Find the ISD at then middle of the text box
                        windowMidPoint = CType(columnLength / 2, Int32)
                        If (Len(resultItem) <= columnLength) Then
                            ' The string fits entirely in to the textbox
                            foundString = resultItem
                        Else
                            ' term to be displayed at the middle of the window
                            ' Special cases -- result item is less than window size
                            ' * ISD is at the end of the string
                            If (((strPos + Len(prefixText)) >= (Len(resultItem) - 1)) _
                                        OrElse ((Len(resultItem) - strPos) < windowMidPoint)) Then
                                ' Show the rest of the string
                                foundString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, ((Len(resultItem) - 1) _
                                                - columnLength), (Len(resultItem) - 1), BaseClasses.Utils.StringUtils.Direction.Backward)
                            Else
                                ' String fits in text box in tems of length, show everything upto the 
                                ' a few spaces before the ISD
                                        
                                If strPos <= windowMidPoint Then
                                    ' The match lies within the first half-window, so the window
                                    ' starts at 0 and no centring is possible.
                                    foundString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                                Else
                                    ' The match is placed near the window centre. For example,
                                    ' columnLength 20 gives midpoint 10, and strPos 35 asks for
                                    ' 25..45 and trims inward to whole words.
                                    foundString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, strPos - windowMidPoint, strPos - windowMidPoint + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                                End If
                            End If
                        End If
                                
                    Else
                        If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                            ' The string is displayed at the end fo the matched string
                            ' Find the first space after the string index
                            regSpace = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                    
                            ' strPos moves to the first whitespace after the matched text, or to
                            ' the string end. The display then ends on a word boundary.
                            Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(strPos, 0), StringComparison.CurrentCultureIgnoreCase)
                            If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), strPos + 1) Else endOfMatch = strPos + 1
                            If (regSpace.IsMatch(resultItem, endOfMatch)) Then
                                strPos = regSpace.Match(resultItem, endOfMatch).Index
                            Else
                                strPos = resultItem.Length
                            End If
                            ' Special case - end of string is before the columnLength
                            ' The string will be the beginning part of the string itself
                            If (strPos > Len(resultItem)) Then
                                strPos = Len(resultItem)
                            End If
                            ' For example, with the space at 14 and columnLength 20, the first 14
                            ' characters are shown. With the space at 40, the text 20..40 is
                            ' trimmed backward to whole words.
                            If (strPos <= columnLength) Then
                                foundString = resultItem.Substring(0, strPos)
                            Else
                                ' Display until the end of the string or the columnLength, whichever is first
                                foundString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, (strPos - columnLength), (strPos), BaseClasses.Utils.StringUtils.Direction.Backward)
                            End If
                        End If
                                
                    End If
                            
                    
                            
                End If

                ' Check to make sure that the match is in the string (relevant when the entire string is visible)
                ' start the search from the "potential" beginning of the match
                finalMatch = foundString.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                ' This is the check that rejects a non-match. The anywhereinstring branch above
                ' lets strPos = -1 through, so a window without the prefix must return False here.
                If (finalMatch < 0) Then
                    Return False
                End If
                ' Look for newlines in the found string.
                ' Find the occurrence of a new line from the beginning of the match
                regMainBuffer = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                windowStartSpace = -1
                If (regMainBuffer.IsMatch(foundString, finalMatch)) Then
                    windowStartSpace = regMainBuffer.Match(foundString, finalMatch).Index
                End If
                If (windowStartSpace > -1) Then
                    foundString = foundString.Substring(0, windowStartSpace)
                End If
                ' Look for newlines before the match
                regSpaceBuffer = New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", (System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft))
                beginMatch = -1
                If (regSpaceBuffer.IsMatch(foundString, finalMatch)) Then
                    beginMatch = regSpaceBuffer.Match(foundString, finalMatch).Index
                End If
                If (beginMatch > -1) Then
                    foundString = foundString.Substring((beginMatch + regSpaceBuffer.Match(foundString, finalMatch).Length))
                End If
                ' Add the string to the list
                If (Not String.IsNullOrEmpty(foundString) AndAlso (Not resultList.Contains(foundString))) Then
                    resultList.Add(foundString)
                    doesContainMatch = True
                End If
            End If
            Return doesContainMatch
        End Function

        Public Overridable Sub Validate()
          
        End Sub

        Public Overridable Sub Delete()
            ' A record that was never saved has no key, so nothing is deleted.
            If (Me.IsNewRecord) Then
                Return
            End If

            ' RecordUniqueId must be in XML key form, as written by DataBind through ToXmlString.
            Dim pkValue As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)

            DepartmentsTable.DeleteRecord(pkValue)
    
        End Sub

#End Region
    
#Region "Helper Properties"
    
        Public Overridable Property PreviousUIData() As Hashtable
            Get
                Return Me._PreviousUIData
            End Get
            Set
                Me._PreviousUIData = value
            End Set
        End Property
        Private _PreviousUIData As New Hashtable
    
        Public Property RecordUniqueId() As String
            Get
                ' The key lives in ViewState under a class-specific name, so it survives postbacks
                ' of the same page.
                Return CType(Me.ViewState("BaseDepartmentsRecordControl_Rec"), String)
            End Get
            Set
                Me.ViewState("BaseDepartmentsRecordControl_Rec") = value
            End Set
        End Property
    
        Public Shadows Property DataSource() As DepartmentsRecord
            Get
                ' CType throws InvalidCastException if the base field holds a record of another
                ' type.
                Return CType(Me._DataSource, DepartmentsRecord)
            End Get
            Set
                Me._DataSource = value
            End Set
        End Property
    
    
        Public Overridable Property CheckSum() As String
            Get
                Return Me._checkSum
            End Get
            Set
                Me._checkSum = value
            End Set
        End Property
        Private _checkSum As String
    
#End Region  
     
#Region "Implementaion of IPageableComponent interface"
  
  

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
                ' TotalPages is recomputed only when PageSize is positive. For example, 45 records
                ' at 20 per page gives Ceiling(2.25) = 3, and with PageSize 0 TotalPages keeps its
                ' old value.
                If (Me.PageSize > 0) Then
                    Me.TotalPages = CType(Math.Ceiling(CType(value / Me.PageSize, Double)), Integer)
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
        
    
#End Region
    
#Region "Helper Functions"
    
        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Overloads Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Return Me.EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing
            ' Lookup errors are discarded here. A missing record matters only when the URL
            ' contains an expression, which the next check catches.
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Report an error if the record is not found and an expression was specified in the url.
                ' This might occur when an Add Record to Master-Detail page has not been saved.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Overloads Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As DepartmentsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch ex As Exception
            End Try
            If (rec Is Nothing) AndAlso (url.IndexOf("{") >= 0) Then
                ' Report an error if the record is not found and an expression was specified in the url.
                ' This might occur when an Add Record to Master-Detail page has not been saved.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False, the five-argument overload is called with False.
            ' Otherwise the default four-argument form is used.
            If includeSession Then
                Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)
            End If
        End Function

        Public Overridable Function GetRecord() As DepartmentsRecord
            ' The bound DataSource wins. Otherwise the ViewState key is used, and an empty
            ' non-Nothing key is still passed to the lookup.
            If (Not Me.DataSource Is Nothing) Then
                Return Me.DataSource
            End If
            If (Not Me.RecordUniqueId Is Nothing) Then
                Return DepartmentsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            ' Having neither a bound record nor a stored key is an error, not an empty result.
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function
    
        ' Shadow the Page object with a strongly typed version, for ease-of-use.
        Public Shadows ReadOnly Property [Page]() As BaseApplicationPage
            Get
                ' CType throws if the hosting page does not derive from BaseApplicationPage.
                Return CType(MyBase.Page, BaseApplicationPage)
            End Get
        End Property
    
#End Region
  
#Region "Control Properties"
  
    
        Public ReadOnly Property DialogEditButton() As System.Web.UI.WebControls.ImageButton
            Get
                ' Each control property searches the control tree again on every access. Nothing
                ' is cached.
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), System.Web.UI.WebControls.ImageButton)
            End Get
        End Property
    
        Public ReadOnly Property Name() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Name"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property NameLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "NameLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
            End Get
        End Property
    
        Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
        Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
            Get
                Return CType(Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
            End Get
        End Property
    
#End Region
    
End Class
  
End Namespace
