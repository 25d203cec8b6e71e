#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports BaseClasses.Web.UI.WebControls
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports JobApplicationSystem.Business
Imports JobApplicationSystem.Data
Imports System.Text.RegularExpressions


#End Region

  
Namespace Controls.Show_JobOpenings


Public Class BaseJobOpeningsRecordControl
        Inherits BaseApplicationRecordControl
        Public Sub New()

        End Sub
  
        

        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)
        Private _PreviousUIData As New Hashtable

        Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
        End Sub

        
        Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        
                AddHandler DialogEditButton.Click, AddressOf DialogEditButton_Click
              
                AddHandler DepartmentID.Click, AddressOf DepartmentID_Click
              
                AddHandler JobPosition.Click, AddressOf JobPosition_Click
              
        End Sub
        
        
        Public Overridable Sub LoadData()
          ' Load the data from the database into the DataSource.
          ' This function tries to reload the DataSource from the Database.

          
          If (Not RecordUniqueId Is Nothing) AndAlso (RecordUniqueId.Trim() <> "") Then
                DataSource = JobApplicationSystem.Business.BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
                Return
            End If

          ' Load the data from the database into the DataSource.
          ' This function tries to reload the DataSource from the
          ' first non-null parameter found.

          Dim wc As WhereClause = Me.CreateWhereClause()
          Dim p As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"),System.Web.UI.WebControls.Panel)
          If Not p Is Nothing Then
            p.Visible = True
          End If
          If wc Is Nothing OrElse Not wc.RunQuery Then
            DataSource = New JobOpeningsRecord()
            If Not p Is Nothing Then
              p.Visible = False
            End If
            Return
          End If
          Dim recList() As JobOpeningsRecord = JobOpeningsTable.GetRecords(wc, Nothing, 0, 2)
          If recList.Length = 0 Then
            wc.RunQuery = False
            If Not p Is Nothing Then
              p.Visible = False
            End If
            Return
          End If
          DataSource = BaseJobOpeningsTable.GetRecord((CType(recList(0), PrimaryKeyRecord)).GetID.ToXmlString(), True)

        End Sub

        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to 
            ' values from the DataSource.  If the DataSource is not yet
            ' populated, it first calls LoadData() to populate the 
            ' DataSource. This is the definitive read on page load logic

            ' Any changes to the DataSource after DataBind is called will
            ' not be reflected in the user interface controls unless the
            ' DataBind() method is called again.

            
            MyBase.DataBind()

          ' if we clean up the session - we need to clean up the controls we put there too. 
          Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                Return
            End If

          ' Setup the data on the user controls.

          
          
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
            
          Me.SetDialogEditButton()

          ' We need to know this in preRender to display records if there is a value selected in ShowAll
          ' If rec is Nothing And primary key is provided, assume it is a new record.
          Me.IsNewRecord = True

          If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
            If (Not Me.DataSource.GetID() Is Nothing) Then Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
          End If
          Dim tc As ApplicationsTableControl

          
          Dim recControl As Boolean = False
          tc = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ApplicationsTableControl"),ApplicationsTableControl)
          If recControl OrElse Me.Page.IsPageRefresh Then
            tc.ResetControl()
          End If
          Me.Page.SetControl("ApplicationsTableControl")

        
        End Sub

        
        
        Public Overridable Sub SetDepartmentID()
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.DepartmentIDSpecified Then

              Dim formattedValue As String = ""
              


              Dim isExpandableNonCompositeForeignKey As Boolean = False
              isExpandableNonCompositeForeignKey = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.JobOpeningsTable.DepartmentID)
              If isExpandableNonCompositeForeignKey AndAlso Business.JobOpeningsTable.DepartmentID.IsApplyDisplayAs Then
                formattedValue = Business.JobOpeningsTable.GetDFKA(Me.DataSource.DepartmentID.ToString, Business.JobOpeningsTable.DepartmentID, Nothing)
                ' formattedValue may be null at this stage for certain tables like -2. 
                ' if it is, we need to take the formatted value of the DepartmentsID table.
                If formattedValue Is Nothing Then
                  formattedValue = Me.DataSource.Format(Business.JobOpeningsTable.DepartmentID)
                End If
              Else
                formattedValue = Me.DataSource.DepartmentID.ToString
              End If


              Me.DepartmentID.Text = HttpUtility.HtmlEncode(formattedValue)

              Me.DepartmentID.ToolTip = "Go to " & formattedValue.Replace("<wbr/>", "")

          Else
            ' there is no data source - bind to the default for the column
            Me.DepartmentID.Text = Business.JobOpeningsTable.DepartmentID.Format(Business.JobOpeningsTable.DepartmentID.DefaultValue)
          End If
          
        End Sub

        
        
        Public Overridable Sub SetDescription()
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.DescriptionSpecified Then

            Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.Description)
            
            If formattedValue IsNot Nothing Then
            Dim strLen As Int32, MaxLen As Integer
            MaxLen = 300
            strLen = Len(formattedValue)
            Dim initialfomattedValueLength As Integer = strLen

            If (strLen >= 300) Then
              strLen = 300
              formattedValue = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(formattedValue)
              formattedValue = HttpUtility.HtmlEncode(formattedValue)
            End If
            If (initialfomattedValueLength >= MaxLen) Then
              Dim JavaScriptString As String = HttpUtility.HtmlEncode(Business.JobOpeningsTable.Description.Name)
              If Not HttpUtility.HtmlEncode("%ISD_DEFAULT%").Equals("%ISD_DEFAULT%") Then
                JavaScriptString = HttpUtility.HtmlEncode(Page.GetResourceValue("%ISD_DEFAULT%"))
              End If
              formattedValue = "<a " _
              & "onclick='gPersist=true;' " _
              & "class='truncatedText' " _
              & "onmouseout='detailRolloverPopupClose();' " _
              & "onmouseover='SaveMousePosition(event); delayRolloverPopup(""PageMethods.GetRecordFieldValue(\""JobApplicationSystem.Business.JobOpeningsTable, JobApplicationSystem.Business\"",\""" _
              & System.Web.HttpUtility.UrlEncode(Me.DataSource.GetID.ToString()).Replace("\", "\\\\") _
              & "\"", \""Description\"", \""Description\"", \""" & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(JavaScriptString.Substring(0, JavaScriptString.Length)) & "\"", \""" & Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"", 500);'>" _
              & BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, Math.Min(strLen, Len(formattedValue))))
              If strLen = 300 Then
                formattedValue = formattedValue & "...</a>"
              Else
                formattedValue = formattedValue & "</a>"
                formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedValue & "</td></tr></table>"
              End If
            Else
              If strLen = 300 Then
                formattedValue = BaseClasses.Utils.NetUtils.EncodeStringForHtmlDisplay(formattedValue.Substring(0, strLen))
                formattedValue = formattedValue & "..."
              Else
                formattedValue = "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>" & formattedValue & "</td></tr></table>"
              End If
            End If
            End If

            Me.Description.Text = formattedValue

          Else
            ' the DataSource is not available.
            Me.Description.Text = Business.JobOpeningsTable.Description.Format(Business.JobOpeningsTable.Description.DefaultValue)
          End If

          If Me.Description.Text Is Nothing OrElse Me.Description.Text.Trim() = "" Then
            Me.Description.Text = "&nbsp;"
          End If
        End Sub

        
        
        Public Overridable Sub SetExpirationDate()
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.ExpirationDateSpecified Then

            Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.ExpirationDate)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.ExpirationDate.Text = formattedValue

          Else
            ' the DataSource is not available.
            Me.ExpirationDate.Text = Business.JobOpeningsTable.ExpirationDate.Format(Business.JobOpeningsTable.ExpirationDate.DefaultValue)
          End If

          If Me.ExpirationDate.Text Is Nothing OrElse Me.ExpirationDate.Text.Trim() = "" Then
            Me.ExpirationDate.Text = "&nbsp;"
          End If
        End Sub

        
        
        Public Overridable Sub SetJobPosition()
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.JobPositionSpecified Then

              Dim formattedValue As String = ""
              


              Dim isExpandableNonCompositeForeignKey As Boolean = False
              isExpandableNonCompositeForeignKey = Business.JobOpeningsTable.Instance.TableDefinition.IsExpandableNonCompositeForeignKey(Business.JobOpeningsTable.JobPosition)
              If isExpandableNonCompositeForeignKey AndAlso Business.JobOpeningsTable.JobPosition.IsApplyDisplayAs Then
                formattedValue = Business.JobOpeningsTable.GetDFKA(Me.DataSource.JobPosition.ToString, Business.JobOpeningsTable.JobPosition, Nothing)
                ' formattedValue may be null at this stage for certain tables like -2. 
                ' if it is, we need to take the formatted value of the PositionsID table.
                If formattedValue Is Nothing Then
                  formattedValue = Me.DataSource.Format(Business.JobOpeningsTable.JobPosition)
                End If
              Else
                formattedValue = Me.DataSource.JobPosition.ToString
              End If


              Me.JobPosition.Text = HttpUtility.HtmlEncode(formattedValue)

              Me.JobPosition.ToolTip = "Go to " & formattedValue.Replace("<wbr/>", "")

          Else
            ' there is no data source - bind to the default for the column
            Me.JobPosition.Text = Business.JobOpeningsTable.JobPosition.Format(Business.JobOpeningsTable.JobPosition.DefaultValue)
          End If
          
        End Sub

        
        
        Public Overridable Sub SetOpenDate()
          If (Not Me.DataSource Is Nothing) AndAlso Me.DataSource.OpenDateSpecified Then

            Dim formattedValue As String = Me.DataSource.Format(Business.JobOpeningsTable.OpenDate)
            formattedValue = HttpUtility.HtmlEncode(formattedValue)
            Me.OpenDate.Text = formattedValue

          Else
            ' the DataSource is not available.
            Me.OpenDate.Text = Business.JobOpeningsTable.OpenDate.Format(Business.JobOpeningsTable.OpenDate.DefaultValue)
          End If

          If Me.OpenDate.Text Is Nothing OrElse Me.OpenDate.Text.Trim() = "" Then
            Me.OpenDate.Text = "&nbsp;"
          End If
        End Sub

        
        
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

        
        ' to be called from subclass - Called by PostBack Handler only.
        Public Overridable Sub ResetControl()
            ' Place holder for subclass
        End Sub

        
            Public Overridable Overloads Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
              If e Is Nothing Then
                 e = New FormulaEvaluator(Nothing)
              End If
              e.Variables.Clear()
              If Not variables Is Nothing Then
                For Each item As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(item.Key, item.Value)
                Next
              End If
              If dataSourceForEvaluate Is Nothing Then
                 e.DataSource = Me.DataSource
              Else
                 e.DataSource = dataSourceForEvaluate
              End If
              e.CallingControl = Me
              Dim result As Object = e.Evaluate(formula)
              If result Is Nothing Then
                Return ""
              End If
              If (Not String.IsNullOrEmpty(format)) Then
                  If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                      Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
                  End If
              End If
              Return result.ToString()
            End Function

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

        
        Public Overridable Sub RegisterPostback()

        

        End Sub

        
        Public Overridable Sub SaveData()
          ' The following code saves the data from field controls to the underlying
          ' data source.

          ' Reload the DataSource.
          Me.LoadData()
          
          Dim recordPanel As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobOpeningsRecordControlPanel"),System.Web.UI.WebControls.Panel)
          If Not IsNothing(recordPanel) Then
            If Not recordPanel.Visible Then
              Return
            End If
          End If

          If IsNothing(Me.DataSource) Then
            Return
          End If

          ' Validate the data before attempting to save.
          Me.Validate()

          ' read the UI data into the DataSource.
          Me.GetUIData()

          ' Save the changes to the database.
          If Me.DataSource.IsAnyValueChanged Then
                    Me.DataSource.Save()
          End If

          ' set datachanged flag in parent page. This datachanged flag is used to determine 
          ' whether the UI controls need to be re-populated with data from the database.
          Me.DataChanged = True
          Me.ResetData = True
          ' Save additional tables.

          Dim tc As ApplicationsTableControl
          
          tc = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me.Page, "ApplicationsTableControl"),ApplicationsTableControl)
          tc.SaveData()

        
        End Sub

        
    Public Overridable Sub GetUIData()
      Me.GetDepartmentID()
    
      Me.GetDescription()
    
      Me.GetExpirationDate()
    
      Me.GetJobPosition()
    
      Me.GetOpenDate()
    End Sub

      ' Get data from DepartmentID field control and populates the Business Data Field.
      ' To be customized in the user control subclass.
      
      Public Overridable Sub GetDepartmentID()
      End Sub
      
      ' Get data from Description field control and populates the Business Data Field.
      ' To be customized in the user control subclass.
      
      Public Overridable Sub GetDescription()
      End Sub
      
      ' Get data from ExpirationDate field control and populates the Business Data Field.
      ' To be customized in the user control subclass.
      
      Public Overridable Sub GetExpirationDate()
      End Sub
      
      ' Get data from JobPosition field control and populates the Business Data Field.
      ' To be customized in the user control subclass.
      
      Public Overridable Sub GetJobPosition()
      End Sub
      
      ' Get data from OpenDate field control and populates the Business Data Field.
      ' To be customized in the user control subclass.
      
      Public Overridable Sub GetOpenDate()
      End Sub

      ' Create a where clause for the page to use in querying the data.
      ' 
        Public Overridable Function CreateWhereClause() As WhereClause
          ' Create a where clause for the filters on this panel.

      Dim firstQSClause As Boolean = False
      Dim firstASClause As Boolean = False
 
      ' This calls resets the XXXTable.InnerFilter so that 
      ' the filter can be reapplied to a clean where clause.We need to call this function every time we execute a select
      ' query.This should be called before InnerFilter is set by the GetUrlFilter functions below.
      JobOpeningsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.


            Dim JobOpeningsParam As String
      JobOpeningsParam = Me.Page.Decrypt(Me.Page.Request.QueryString("JobOpenings"))

             If JobOpeningsParam Is Nothing OrElse JobOpeningsParam.Trim = "" Then
               Throw New System.Exception(Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "JobOpenings"))
             End If

            

      ' Save URL parameters to Session so other pages may access these values, if necessary.
      System.Web.HttpContext.Current.Session("QueryString in Show-JobOpenings") = JobOpeningsParam

                
                If BaseClasses.Data.KeyValue.IsXmlKey(JobOpeningsParam) Then
                  ' Parameter is in Xml Key format.
                  Dim pkValue As BaseClasses.Data.KeyValue = KeyValue.XmlToKey(JobOpeningsParam)
                  wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(JobOpeningsTable.ID0))
                Else ' Not Xml format. We will assume this is the only parameter.
                  wc.iAND(JobOpeningsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, JobOpeningsParam)
                End If


            Return wc
        End Function

        ' Create a where clause for the page to use in querying records to display for selection.
      ' searchText to be used in search in all the string type columns
      ' Closing parenthsis ) to be appended when this function is over ridden
      ' and more search columns are added.
      ' 
      Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
          ' Create a where clause for the filters on this panel.

      ' This calls resets the XXXTable.InnerFilter so that 
      ' the filter can be reapplied to a clean where clause.We need to call this function every time we execute a select
      ' query.This should be called before InnerFilter is set by the GetUrlFilter functions below.
      JobOpeningsTable.Instance.InnerFilter = Nothing
      Dim wc As WhereClause = New WhereClause()
      
      Dim firstQSClause As Boolean = False
      Dim firstASClause As Boolean = False

      ' Compose the WHERE clause consiting of:
      ' 1. Static clause defined at design time.
      ' 2. User selected search criteria.
      ' 3. User selected filter criteria.

      Dim AppRelativeVirtualPath As String = CType(System.Web.HttpContext.Current.Session("AppRelativeVirtualPath"), String)
           
        Return wc
      End Function
      

    Public Overridable Function FormatSuggestions( _
    ByVal prefixText As String, _
    ByVal resultItem As String, _
    ByVal columnLength As Integer, _
    ByVal AutoTypeAheadDisplayFoundText As String, _
    ByVal autoTypeAheadSearch As String, _
    ByVal AutoTypeAheadWordSeparators As String, _
    ByVal resultList As ArrayList) As Boolean

        Return FormatSuggestions( _
            prefixText, _
            resultItem, _
            columnLength, _
            AutoTypeAheadDisplayFoundText, _
            autoTypeAheadSearch, _
            AutoTypeAheadWordSeparators, _
            resultList, _
            False)

    End Function 'FormatSuggestions

    Public Overridable Function FormatSuggestions( _
            ByVal prefixText As String, _
            ByVal resultItem As String, _
            ByVal columnLength As Integer, _
            ByVal AutoTypeAheadDisplayFoundText As String, _
            ByVal autoTypeAheadSearch As String, _
            ByVal AutoTypeAheadWordSeparators As String, _
            ByVal resultList As ArrayList, _
            ByVal stripHTML As Boolean) As Boolean

        If stripHTML Then
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If

        ' start pointer to searched text
        Dim startPos As Integer = resultItem. _
            ToUpper( _
                System.Threading.Thread.CurrentThread.CurrentCulture) _
            . _
        IndexOf( _
            prefixText.ToUpper( _
                System.Threading.Thread.CurrentThread.CurrentCulture))

        Dim trailingTextLength As Integer
        Dim returnString As String = ""
        Dim foundWordStartSeparator As Boolean = False
        Dim added As Boolean = False

        ' get the text to be displayed based on the properties set in the aspx file
        If (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch) _
            .Equals("wordsstartingwithsearchstring")) And Not startPos = 0 Then

            ' if word peeking is set and the search string is not the first characters in the 
            ' string (at index 0) the peek for word starts

            ' create a new Regex with an alternative characters at the start of the word
            ' find the first char that is followed by the search string
            Dim wordSeparatorExpression As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If wordSeparatorExpression.IsMatch(resultItem) Then
                startPos = wordSeparatorExpression.Match(resultItem).Index
                foundWordStartSeparator = True
            End If

            ' if the match was not from the first character in the string
            If startPos >= 0 AndAlso Not resultItem.Chars(startPos).ToString = " " Then
                ' peek at the rest of the word
                Dim wordExpression As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If wordExpression.IsMatch(resultItem) Then
                    startPos = wordExpression.Match(resultItem).Index
                    foundWordStartSeparator = True
                End If
            End If
        End If

        If startPos = 0 Or foundWordStartSeparator Or (BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then

            ' if the found match is in the first chars, or a word peek has been successful, or 
            ' search anywhere is set

            If (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then

                ' if to display text found from beginning, take the start of the search string to the end 
                ' if the string is less than the set length to display

                ' peek at the start of the word when the search is anywhere in the string
                Dim wordPeekExpression As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") AndAlso _
                    wordPeekExpression.IsMatch(resultItem) Then
                    startPos = wordPeekExpression.Match(resultItem).Index
                    foundWordStartSeparator = True
                End If

                If Len(resultItem) - startPos <= columnLength Then
                    If startPos = 0 Then
                        returnString = resultItem
                    Else
                        returnString = resultItem.Substring(startPos)
                    End If
                Else
                    returnString = BaseClasses.Utils.StringUtils. _
                        GetSubstringWithWholeWords( _
                            resultItem, startPos, startPos + columnLength, _
                                BaseClasses.Utils.StringUtils.Direction.Forward)
                End If

            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then

                ' if to display text found from middle
                ' if the string is less than the set length to display

                trailingTextLength = CInt(columnLength / 2)
                If Len(resultItem) <= columnLength Then
                    returnString = resultItem
                ElseIf startPos + Len(prefixText) >= Len(resultItem) - 1 OrElse _
                        Len(resultItem) - startPos < trailingTextLength Then

                    returnString = BaseClasses.Utils.StringUtils. _
                        GetSubstringWithWholeWords( _
                            resultItem, Len(resultItem) - 1 _
                                - columnLength, Len(resultItem) - 1, _
                                    BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf startPos <= trailingTextLength Then

                    returnString = BaseClasses.Utils.StringUtils. _
                        GetSubstringWithWholeWords( _
                            resultItem, 0, columnLength, _
                                BaseClasses.Utils.StringUtils.Direction.Forward)
                Else

                    returnString = BaseClasses.Utils.StringUtils. _
                        GetSubstringWithWholeWords( _
                            resultItem, startPos - trailingTextLength, _
                                startPos - trailingTextLength + _
                                    columnLength, _
                                        BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf (BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then

                ' if to display text found from the end
                ' look for a white space after the end of the search string
                ' if white space is not found, take the length of the whole string and display
                ' the last "length" number of characters

                ' find next white space (word boundary)
                Dim spaceExpr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(startPos, 0), StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), startPos + 1) Else endOfMatch = startPos + 1
                If spaceExpr.IsMatch(resultItem, endOfMatch) Then
                    startPos = (spaceExpr.Match(resultItem, endOfMatch)).Index
                Else
                    startPos = resultItem.Length
                End If
                If (startPos > Len(resultItem)) Then
                    startPos = Len(resultItem)
                End If
                If (startPos <= columnLength) Then
                    returnString = resultItem.Substring(0, startPos)
                Else
                    returnString = BaseClasses.Utils.StringUtils. _
                        GetSubstringWithWholeWords( _
                            resultItem, startPos - columnLength, startPos, _
                                BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If

            Dim indexOfSearchText As Integer = returnString. _
                IndexOf( _
                    prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If indexOfSearchText < 0 Then
                Return False
            End If

            ' remove CR/LF if returnstring contains
            Dim rgxStr1 As Regex = _
                New Regex("(" + ChrW(13) + ChrW(10) + "|\n)", RegexOptions.IgnoreCase)
            Dim crLfPos1 As Integer = -1
            If rgxStr1.IsMatch(returnString, indexOfSearchText) Then
                crLfPos1 = rgxStr1.Match(returnString, indexOfSearchText).Index
            End If
            If crLfPos1 > -1 Then
                returnString = returnString.Substring(0, crLfPos1)
            End If

            Dim rgxStr2 As Regex = _
                New Regex("(" + ChrW(13) + ChrW(10) + "|\n)", _
                    RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
            Dim crLfPos2 As Integer
            crLfPos2 = -1

            If rgxStr2.IsMatch(returnString, indexOfSearchText) Then
                crLfPos2 = rgxStr2.Match(returnString, indexOfSearchText).Index
            End If
            If crLfPos2 > -1 Then
                returnString = returnString. _
                    Substring(crLfPos2 + rgxStr2.Match(returnString, indexOfSearchText).Length)
            End If
            If Not String.IsNullOrEmpty(returnString) AndAlso Not resultList.Contains(returnString) Then
                resultList.Add(returnString)
                added = True
            End If
        End If

        Return added
    End Function ' FormatSuggestions


      Public Overridable Sub Validate()
          ' Here you put code to validate data on the UI before it is saved to the database.

      End Sub
      
    ' Delete the data for this panel from the database.
      Public Overridable Sub Delete()

         
         If Me.IsNewRecord Then
                Return
            End If

            ' Create a primary key and set the value to the unique Id of this record.
            Dim pk as KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
          
          
          JobApplicationSystem.Business.BaseJobOpeningsTable.DeleteRecord(pk)

        End Sub
        
    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

      Try
        DbUtils.StartTransaction()
        Me.RegisterPostback()
        If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
            Me.LoadData()
            Me.DataBind()
        End If

      Catch ex as Exception
        BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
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

          Dim isNewRecordText As String = CType(ViewState("IsNewRecord"), String)
          If isNewRecordText IsNot Nothing AndAlso Not isNewRecordText.Trim = "" Then
            Me.IsNewRecord = CType(System.Boolean.Parse(isNewRecordText), Boolean)
          End If

          Dim myCheckSum As String = CType(ViewState("CheckSum"), String)
          If myCheckSum IsNot Nothing AndAlso Not myCheckSum.Trim = "" Then
            Me.CheckSum = myCheckSum
          End If

    End Sub

    Protected Overrides Function SaveViewState() As Object
      ViewState("IsNewRecord") = Me.IsNewRecord.ToString
      ViewState("CheckSum") = Me.CheckSum

      Return MyBase.SaveViewState()
    End Function

        ' Generate the event handling functions for button events.
        
      
      
      
      Public Overridable Sub SetDialogEditButton()

        
      End Sub

      Public Overridable Sub DialogEditButton_Click(ByVal sender As Object, ByVal args As System.Web.UI.ImageClickEventArgs)

          Dim url As String = "../JobOpenings/Edit-JobOpenings.aspx?JobOpenings={PK}"
                
          If Page.Request("RedirectStyle") <> "" Then
            url += "&RedirectStyle=" & Page.Request("RedirectStyle")
          End If

            ' Setup the target url and target type

          Dim doNavigate As Boolean = True
          Dim strError As String = ""

            Try 
                DbUtils.StartTransaction()

                url = Me.ModifyRedirectUrl(url, "",True )
                url = Page.ModifyRedirectUrl(url, "",True )
            Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              doNavigate = False
              Me.Page.ErrorOnPage = True
              
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction()
            End Try
          If doNavigate Then
            ' Perform the Navigation.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
          End If

        

      End Sub
      Public Overridable Sub DepartmentID_Click(ByVal sender As Object, ByVal args As EventArgs)

          Dim url As String = "../Departments/Show-Departments.aspx?Departments={JobOpeningsRecordControl:FK:DepartmentsJobOpenings}"
                
          If Page.Request("RedirectStyle") <> "" Then
            url += "&RedirectStyle=" & Page.Request("RedirectStyle")
          End If

            ' Setup the target url and target type

          Dim doNavigate As Boolean = True
          Dim strError As String = ""

            Try 
                DbUtils.StartTransaction()

                url = Me.ModifyRedirectUrl(url, "",True )
                url = Page.ModifyRedirectUrl(url, "",True )
            Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              doNavigate = False
              Me.Page.ErrorOnPage = True
              
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction()
            End Try
          If doNavigate Then
            ' Perform the Navigation.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
          End If

          
      End Sub
      
      Public Overridable Sub JobPosition_Click(ByVal sender As Object, ByVal args As EventArgs)

          Dim url As String = "../Positions/Show-Positions.aspx?Positions={JobOpeningsRecordControl:FK:PositionsJobOpenings}"
                
          If Page.Request("RedirectStyle") <> "" Then
            url += "&RedirectStyle=" & Page.Request("RedirectStyle")
          End If

            ' Setup the target url and target type

          Dim doNavigate As Boolean = True
          Dim strError As String = ""

            Try 
                DbUtils.StartTransaction()

                url = Me.ModifyRedirectUrl(url, "",True )
                url = Page.ModifyRedirectUrl(url, "",True )
            Catch ex As Exception
              Me.Page.RollBackTransaction(sender)
              doNavigate = False
              Me.Page.ErrorOnPage = True
              
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
            Finally
              DbUtils.EndTransaction()
            End Try
          If doNavigate Then
            ' Perform the Navigation.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.Response.Redirect(url)
          End If

          
      End Sub
      
        ' --------------------------------------------------
        ' The following overridable properties include
        ' their default implementations.  You may override
        ' them in JobOpeningsRecordControl.
        ' place your code in the 
        ' JobOpeningsRecordControl.vb file instead.
        ' --------------------------------------------------
        
        ' Only one record is referenced by a Details form
        ' Therefore, we store its primary key(s) in the view state.
        
      Public Overridable Property PreviousUIData() As Hashtable
       Get
         Return _PreviousUIData
       End Get
         Set(ByVal value As Hashtable)
           _PreviousUIData = value
         End Set
      End Property

      
      Public Property RecordUniqueId() As String
        Get
            Return CType(ViewState("BaseJobOpeningsRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            ViewState("BaseJobOpeningsRecordControl_Rec") = value
        End Set
      End Property

    Public Property DataSource() As JobApplicationSystem.Business.JobOpeningsRecord
    Get
        Return CType(Me._DataSource, JobApplicationSystem.Business.JobOpeningsRecord)
    End Get
    Set(ByVal value As JobApplicationSystem.Business.JobOpeningsRecord)
        Me._DataSource = value
    End Set
    End Property
      
    ' Property - CheckSum
    Private _checkSum As String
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
            ' compute the total pages
            If PageSize > 0 Then
                Me.TotalPages = CInt(Math.Ceiling(value / PageSize))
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
            _DisplayLastPage = value
        End Set
    End Property

      
      Public ReadOnly Property DepartmentID() As System.Web.UI.WebControls.LinkButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentID"),System.Web.UI.WebControls.LinkButton)
        End Get
      End Property
      
      Public ReadOnly Property DepartmentIDLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DepartmentIDLabel"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property Description() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Description"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property DescriptionLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DescriptionLabel"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property DialogEditButton() As System.Web.UI.WebControls.ImageButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"),System.Web.UI.WebControls.ImageButton)
        End Get
      End Property
      
      Public ReadOnly Property ExpirationDate() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDate"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property ExpirationDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ExpirationDateLabel"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property JobPosition() As System.Web.UI.WebControls.LinkButton
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPosition"),System.Web.UI.WebControls.LinkButton)
        End Get
      End Property
      
      Public ReadOnly Property JobPositionLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "JobPositionLabel"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property OpenDate() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDate"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property OpenDateLabel() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "OpenDateLabel"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
      Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
          Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"),System.Web.UI.WebControls.Literal)
        End Get
      End Property
      
  ' To provide encplsulation for the "Page" we use casting to generic versions in the Design (Generated code)
  ' This allows VS to directly refer to the appropriate Base classes
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
          Return DirectCast(MyBase.Page, BaseApplicationPage)
      End Get
  End Property

    
      Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)

      End Function

      Public Overrides Function ModifyRedirectUrl(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String
        Return Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)

      End Function

      Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean) As String

        Dim rec As JobOpeningsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' Suppress any exception from GetRecord(), since this might ask 
            ' the user to save the record, which might or might not be the case.
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If
      
        Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
      End Function

      Public Overrides Function EvaluateExpressions(ByVal url As String, ByVal arg As String, ByVal bEncrypt As Boolean, ByVal includeSession As Boolean) As String

        Dim rec As JobOpeningsRecord = Nothing
        Try
            rec = Me.GetRecord()
        Catch ex As Exception
            ' Suppress any exception from GetRecord(), since this might ask 
            ' the user to save the record, which might or might not be the case.
        End Try

        If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
            ' Localization.
            Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
        End If

        If includeSession Then
          Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt)
        Else
          Return Me.EvaluateExpressions(url, arg, CType(rec, BaseClasses.IRecord), bEncrypt, False)
        End If


      End Function

        Public Overridable Function GetRecord() As JobOpeningsRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            If Me.RecordUniqueId IsNot Nothing Then
                Return BaseJobOpeningsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
            Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
        End Function


End Class

  
End Namespace
