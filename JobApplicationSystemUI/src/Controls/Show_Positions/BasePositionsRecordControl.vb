' Shows one Positions record, chosen by the encrypted "Positions" query-string value, as a photo
' thumbnail with a rollover popup and an HTML-encoded title, plus an edit button that redirects to
' the edit page with the record key. Control_PreRender drives the display: it calls LoadData,
' which fetches the record by the stored key or by a filter built in CreateWhereClause, and then
' DataBind, which calls the Set methods and records the key. RecordUniqueId, IsNewRecord and
' CheckSum are kept in ViewState across postbacks, so later LoadData calls take the direct-key
' path. SaveData and Delete rely on the same load sequence and key. The control also prepares
' formula evaluation for the data layer and builds type-ahead suggestion text.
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
Imports System.Text.RegularExpressions
Imports JobApplicationSystem.Data.FormulaEvaluator

#End Region

  
Namespace Controls.Show_Positions

''' <summary>
''' Record control for a single Positions row. Almost every member is Overridable, so a derived
''' class can replace any step of loading, binding, saving or redirecting.
''' </summary>
Public Class BasePositionsRecordControl
        Inherits BaseApplicationRecordControl

        ''' <summary>
        ''' Wraps EvaluateFormula in the data layer's delegate type, so data-source code can call
        ''' back into this control's formula evaluation.
        ''' </summary>
        Public EvaluateFormulaDelegate As New BaseClasses.Data.DataSource.EvaluateFormulaDelegate(AddressOf EvaluateFormula)

        
#Region "Event Handlers"

        ' ** Logic For Control Init event, 
        ' ** Use this event to setup any additional event handlers
        ' ** This event is raised for all the controls on the page
        Protected Overridable Sub Control_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
    
        End Sub
    
        ' ** Logic For Control Load event, 
        ' ** Use this event to add your own initialization/loading
        ' ** NOTE: To execute code only on the first Load of the page, use
        ' ** "If Not Page.IsPostBack Then" like illustrated below:
        ' **    If Not Page.IsPostBack Then
        ' **      put your code here
        ' **    End if 
        Protected Overridable Sub Control_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        
            ' Attached on every Load, postbacks included, because event wiring isn't kept between
            ' requests; the click event is raised after Load, so it reaches this handler.
            AddHandler DialogEditButton.Click, AddressOf DialogEditButton_Click
    
        End Sub
    
#End Region
  
#Region "Helper Functions"

        ''' <summary>
        ''' Sets DataSource in one of two ways: directly from the stored key, or through the
        ''' query-string filter from CreateWhereClause. When there is no filter or no matching row,
        ''' it hides the record panel.
        ''' </summary>
        Public Overridable Sub LoadData()
    
          ' RecordUniqueId is set by DataBind and survives in ViewState, so after the first bind
          ' the record is reloaded by key and the URL isn't parsed again.
          If RecordUniqueId IsNot Nothing AndAlso RecordUniqueId.Trim <> "" Then
    
              ' Load the Data Source from the UniqueId
              DataSource = PositionsTable.GetRecord(Me.RecordUniqueId, True)
    
              Return
    
          End If
    
          ' Load the UniqueId from the database using the filter.
          ' A Unique Record Identifier is used to locate and manipulate this record.
          Dim wc As WhereClause = CreateWhereClause()

          ' The panel may not exist in the markup, so every use below checks for Nothing first.
          Dim pnl As System.Web.UI.WebControls.Panel = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel"), Panel)
          
          If Not pnl  Is Nothing Then
              pnl.Visible = True
          End If
          
          ' With no runnable filter, a blank unsaved record is bound so the Set methods still have
          ' a non-null DataSource, and the panel is hidden.
          If wc Is Nothing OrElse NOT wc.RunQuery Then
            Me.DataSource = New PositionsRecord()
          
            If Not pnl Is Nothing Then
                pnl.Visible = False
            End If
          
            Return
      
          End If
    
          ' Retrieve the record from the database
          Dim recList() As PositionsRecord = PositionsTable.GetRecords(wc, _
                Nothing , 0, 2)

          ' No matching row: the filter is marked not to run and the panel is hidden. DataSource
          ' keeps whatever value it already had.
          If recList.Length = 0 Then
              wc.RunQuery = False

              If Not pnl Is Nothing Then
                  pnl.Visible = False
              End If

              Return
          End If
               
          ' Only the first returned row is used. It is fetched again by its XML key through the
          ' same call as the key path above, so both paths load the record the same way.
          Me.DataSource = PositionsTable.GetRecord(recList(0).GetID().ToXmlString(), True)
    
        End Sub

        
        ''' <summary>
        ''' Must run after LoadData; Control_PreRender calls them in that order. After base binding
        ''' and clearing session-held control values, it fills each field and then derives
        ''' IsNewRecord and RecordUniqueId from the record.
        ''' </summary>
        Public Overrides Sub DataBind()
            ' The DataBind method binds the user interface controls to 
            ' values from the database record.  To do this, it calls the
            ' Set methods for each field on the panel.  For example,
            ' SetFirstName() sets the FirstName field on the panel.

            MyBase.DataBind()

            Me.ClearControlsFromSession()

            ' Make sure that the DataSource is initialized.
            If Me.DataSource Is Nothing Then
                ' Returning here leaves IsNewRecord and RecordUniqueId at their earlier values,
                ' for example those restored from ViewState.
                Return
            End If

            ' Call the Set methods for each controls on the panel
                SetPhoto()
                SetPhotoLabel()
                SetTitle()
                SetTitleLabel()
            ' The label setters are empty hooks, so only Photo and Title, plus any edit-button
            ' override, change the rendered output here.
            SetDialogEditButton()
        
            'set a variable because creating the 'IsNewRecord' may create a record id'
            Me.IsNewRecord = True
    
            ' The blank record that LoadData creates when there is no filter is not created in the
            ' database. IsNewRecord therefore stays True for it, and Delete does nothing.
            If Me.DataSource.IsCreated Then
                Me.IsNewRecord = False
        
                If Me.DataSource.GetID IsNot Nothing Then
                    ' Storing the key makes the next LoadData, including the one inside SaveData,
                    ' fetch this same record directly.
                    Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
                End If
            End If

        End Sub
        
        ''' <summary>
        ''' When the record has a photo, it shows a 100-pixel thumbnail and attaches client scripts
        ''' that open a larger popup on hover. Otherwise the image is hidden.
        ''' </summary>
        Public Overridable Sub SetPhoto()
  
            ' If we are setting the Photo to be invisible,
            ' then there is no reason to set the value
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.PhotoSpecified
     
                ' These handlers pair with the onmouseover script below: the popup opens after a
                ' delay and closes when the pointer leaves the image.
                Me.Photo.Attributes.Add("onclick", "gPersist=true;")
                Me.Photo.Attributes.Add("onmouseout", "detailRolloverPopupClose();")
                ' The popup caption is the HTML-encoded name of the Photo column.
                Dim DisplayText As String = HttpUtility.HtmlEncode(PositionsTable.Photo.Name)
                If HttpUtility.HtmlEncode("%ISD_DEFAULT%") <> "%ISD_DEFAULT%" Then
                    DisplayText = HttpUtility.HtmlEncode(Me.Page.GetResourceValue("%ISD_DEFAULT%"))
                End If
           
                    ' The script saves the pointer position and schedules delayRolloverPopup after
                    ' 500 ms. It passes a PageMethods.GetImage call whose arguments are the
                    ' encrypted table name, the record ID (URL-encoded, then encrypted), the
                    ' encrypted column name, the caption, the localized Close text, and popup
                    ' sizes 200 and 300. Each \"" in the VB literal becomes \" in JavaScript, so
                    ' the inner call stays a quoted string.
                    Me.Photo.Attributes.Add("onmouseover", "SaveMousePosition(event);" + "delayRolloverPopup(""" + "PageMethods.GetImage(\""" & Me.Page.Encrypt("Positions", True) & _
                    "\"", \""" & Me.Page.Encrypt(System.Web.HttpUtility.UrlEncode(CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToString), True) & _
                    "\"", \""" & Me.Page.Encrypt("Photo", True) & _
                    "\"", \""" & NetUtils.EncodeStringForHtmlDisplay(DisplayText.Substring(0, DisplayText.Length)) & _ 
                    "\"", \""" & Me.Page.GetResourceValue("Btn:Close", "JobApplicationSystem") & _
                    "\"", false, 200, 300, true, PopupDisplayWindowCallBackWith20);"",500);")

              ' Display an image with dimensions 100 by 100.
               Me.Photo.ImageUrl = Me.DataSource.FormatImageUrl(PositionsTable.Photo, _                  
                        Me.Page.Encrypt("Positions", True), _
                        Me.Page.Encrypt("Photo", True), _
                        Me.Page.Encrypt(CType(Me.DataSource, BaseClasses.Data.PrimaryKeyRecord).GetID.ToXmlString(), True), _
                        100.0)
                      
                   
                Me.Photo.Visible = True 
            Else
                Me.Photo.Visible = False 
            End If
  
        End Sub

        ''' <summary>
        ''' Shows the record's Title0 value, formatted and HTML-encoded. When the record has no
        ''' value, it shows the column's formatted default instead. A blank result becomes a
        ''' non-breaking space.
        ''' </summary>
        Public Overridable Sub SetTitle()
  
            ' If we are setting the Title to be invisible,
            ' then there is no reason to set the value
            If Me.DataSource IsNot Nothing AndAlso Me.DataSource.Title0Specified Then
     
                Dim formattedValue As String = Me.DataSource.Format(PositionsTable.Title0)
          
                    ' A Literal renders its Text as-is, so without encoding, characters such as <
                    ' in a title would be treated as markup.
                    formattedValue = System.Web.HttpUtility.HtmlEncode(formattedValue)
              
                Me.Title.Text = formattedValue

            Else
                ' The default value is formatted but not HTML-encoded, unlike the branch above.
                Me.Title.Text = PositionsTable.Title0.Format(PositionsTable.Title0.DefaultValue)
            End If
                    
            ' To set an empty Literal to blank, so that the label dont show up on the page       
            If Me.Title.Text Is Nothing OrElse Me.Title.Text.Trim = "" Then
                Me.Title.Text = "&nbsp;"
            End If
            
        End Sub
        
        ''' <summary>
        ''' Empty hooks: the label literals keep their markup text unless a derived class overrides
        ''' these.
        ''' </summary>
        Public Overridable Sub SetPhotoLabel()
        End Sub
        Public Overridable Sub SetTitleLabel()
        End Sub
      
        Public Overridable Sub ResetControl()
        End Sub

         ''' <summary>
         ''' Prepares the evaluator, runs the formula and formats the result. If format is "C" and
         ''' the formula has no "Format(", the value goes through BaseFormulaUtils.Format. If the
         ''' formula contains "Format(", it has already formatted itself, so format is ignored and
         ''' ToString is returned. A null result returns "".
         ''' </summary>
         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
               ByVal variables As IDictionary(Of String, Object), _ 
                    ByVal includeDS As Boolean, _
                       ByVal e As FormulaEvaluator) As String
            If e Is Nothing Then
                e = New FormulaEvaluator()
            End If
            ' A caller may pass in an evaluator that is reused, so its variables are cleared
            ' before this call's variables are copied in. Keys from one IDictionary are distinct,
            ' so none is added twice.
            e.Variables.Clear()

            If variables IsNot Nothing Then
                For Each item As KeyValuePair(Of String, Object) In variables
                    e.Variables.Add(item.Key, item.Value)
                Next
            End If

            ' Passing Nothing evaluates against this control's own record.
            If dataSourceForEvaluate Is Nothing Then
                e.DataSource = Me.DataSource
            Else
                e.DataSource = dataSourceForEvaluate
            End If

            e.CallingControl = Me

            Dim toReturn As Object = e.Evaluate(formula)

            If toReturn Is Nothing Then
                Return ""
            End If

            If Not String.IsNullOrEmpty(format) Then
                ' The "Format(" check is case-sensitive. An empty formula always allows the format
                ' to be applied.
                If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                    Return BaseFormulaUtils.Format(toReturn, format)
                End If
            End If

            Return toReturn.ToString()
        End Function

         ''' <summary>
         ''' Each shorter overload fills in defaults and calls the full version: no record (this
         ''' control's record), no format, no variables, includeDS True, and a new evaluator.
         ''' </summary>
         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
               ByVal variables As IDictionary(Of String, Object), _ 
                    ByVal includeDS As Boolean) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, includeDS, Nothing)
         End Function
        
         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, _
               ByVal variables As IDictionary(Of String, Object)) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, variables, True, Nothing)
        End Function

         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, format, Nothing, True, Nothing)
        End Function
      
       ''' <summary>
       ''' This overload lets a caller supply its own evaluator and variables without a format.
       ''' </summary>
       Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As IDictionary(Of String, Object), _
               ByVal e As FormulaEvaluator) As String

            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, variables, True, e)
        End Function
        
         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
            Return EvaluateFormula(formula, dataSourceForEvaluate, Nothing, Nothing, True, Nothing)
         End Function

         Public Overridable Function EvaluateFormula(ByVal formula As String) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, True, Nothing)
         End Function

         ''' <summary>
         ''' The only overload that lets the caller set includeDS.
         ''' </summary>
         Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
            Return EvaluateFormula(formula, Nothing, Nothing, Nothing, includeDS, Nothing)
         End Function

     
      ''' <summary>
      ''' Empty hook. Control_PreRender calls it before any reload.
      ''' </summary>
      Public Overridable Sub RegisterPostback()

      End Sub


        ''' <summary>
        ''' Reloads the record, returns early if the panel is hidden or there is no record, then
        ''' validates, copies UI values into the record and saves only if something changed. Finally
        ''' it sets the flags that make PreRender rebind.
        ''' </summary>
        Public Overridable Sub SaveData()

            ' Load the record that we are going to save the fields into.  
            ' This function also ensures that we are not allowing someone
            ' to save a record type for which they don't have access, or
            ' trick the application into updating a record for which they 
            ' do not have edit access.
            Me.LoadData()
          

            ' LoadData hides the panel when no row matched, so returning here keeps the blank
            ' placeholder record from being saved.
            Dim recAsControl As System.Web.UI.Control = CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PositionsRecordControlPanel"), Panel)
            If (Not IsNothing(recAsControl) AndAlso Not recAsControl.Visible) Then
                ' Nothing is displayed on the panel.  
                Return
            End If
        
            If IsNothing(Me.DataSource) Then
                Return              ' nothing to do
            End If

         
            Me.Validate()
          
            ' Get the data from the UI and put it into the Record"
            Me.GetUIData()

            ' Skips the database write when no field changed, for example because the only UI
            ' getter is an empty hook.
            If Me.DataSource.IsAnyValueChanged Then
                ' Save the Record
                Me.DataSource.Save()
                
            End If
            
            ' These flags make Control_PreRender call LoadData and DataBind again, so the page
            ' shows the values as stored.
            Me.DataChanged = True
            Me.ResetData = True

    

        End Sub
      
        ''' <summary>
        ''' Copies edited values into DataSource. GetTitle is an empty hook in this class.
        ''' </summary>
        Public Overridable Sub GetUIData()
            
                GetTitle()
            
        End Sub

          Public Overridable Sub GetTitle()

          End Sub


      
          ''' <summary>
          ''' Decrypts the "Positions" query-string value and filters ID0 on it. An XML key is
          ''' unpacked to its ID0 column value; any other string is compared directly. A missing or
          ''' blank value throws a localized error in which {URL} is replaced by "Positions".
          ''' </summary>
          Public Overridable Function CreateWhereClause() As WhereClause
    
              Dim isOnIndexPage As Boolean = False
              Dim isFoundTableInURL As Boolean = False
              ' Clears a filter held on the table instance, so an earlier one doesn't narrow this
              ' query.
              PositionsTable.Instance.InnerFilter = Nothing
              Dim wc As WhereClause = New WhereClause()
    
              Dim Positions_Redirect As String = Me.Page.Decrypt(Me.Page.Request.QueryString("Positions"))
        
              If (Positions_Redirect Is Nothing OrElse Positions_Redirect.Trim() = "") Then
                  Throw New Exception(Me.Page.GetResourceValue("Err:UrlParamMissing", "JobApplicationSystem").Replace("{URL}", "Positions"))
              End If
            
              ' Keeps the decrypted parameter in session under a page-specific key.
              HttpContext.Current.Session("QueryString in Show-Positions") = Positions_Redirect
              
              If BaseClasses.Data.KeyValue.IsXmlKey(Positions_Redirect) Then
                  
                  Dim pkValue As KeyValue = KeyValue.XmlToKey(Positions_Redirect)
              
                  wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(PositionsTable.ID0))
                  
              Else
              
                  ' Some other type of data is passed in ID'
                  wc.iAND(PositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, Positions_Redirect)
                  
              End If
         
              Return wc
          End Function
          
          ''' <summary>
          ''' Clears the table's inner filter and returns a WhereClause with no conditions. The
          ''' search arguments don't change it here.
          ''' </summary>
          Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
    
              'This CreateWhereClause is used for loading the data.
              PositionsTable.Instance.InnerFilter = Nothing
              Dim wc As WhereClause = New WhereClause()
              Dim isOnIndexPage As Boolean = False
              Dim isFoundTableInURL As Boolean = False
        
              Dim AppRelativeVirtualPath As String = CStr(HttpContext.Current.Session("AppRelativeVirtualPath"))
              
              Return wc
          End Function
        
         ''' <summary>
         ''' Same as the full overload with stripHTML set to False.
         ''' </summary>
         Public Overridable Function FormatSuggestions( ByVal prefixText As String, _
                                                       ByVal resultItem As String, _
                                                       ByVal columnLength As Integer, _
                                                       ByVal AutoTypeAheadDisplayFoundText As String, _
                                                       ByVal autoTypeAheadSearch As String, _
                                                       ByVal AutoTypeAheadWordSeparators As String, _
                                                       ByVal resultList As ArrayList) As Boolean   
             Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch,  AutoTypeAheadWordSeparators, resultList, False)
         End Function 
         ''' <summary>
         ''' Finds prefixText in resultItem and checks whether it counts as a match in the
         ''' autoTypeAheadSearch mode. It then cuts a window of about columnLength characters,
         ''' placed according to AutoTypeAheadDisplayFoundText, keeps only the line containing the
         ''' match, and adds the result to resultList if new. Returns True only when something was
         ''' added.
         ''' </summary>
         Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, _
                                                       ByVal AutoTypeAheadDisplayFoundText As String, _
                                                       ByVal autoTypeAheadSearch As String, _
                                                       ByVal AutoTypeAheadWordSeparators As String, _
                                                       ByVal resultList As ArrayList, _ 
                                       ByVal stripHTML As Boolean) As Boolean 
 
            If stripHTML Then
               prefixText = StringUtils.ConvertHTMLToPlainText(prefixText)
               resultItem = StringUtils.ConvertHTMLToPlainText(resultItem)
            End If

            ' The search is case-insensitive because both strings are upper-cased in the current
            ' culture. The result is -1 when the prefix is absent.
            Dim indexOfPrefixText As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))            
            Dim displayText As String = ""
            Dim isTermAddedInList As Boolean = False
            Dim wordStartsWithSearchStringFound As Boolean = False
            
               ' In words-start mode, a match that isn't at position 0 must follow a separator.
               ' AutoTypeAheadWordSeparators goes into the pattern unescaped, so it must be a
               ' valid regex fragment. Example: "Senior Developer", prefix "dev", separators "[
               ' ]": the pattern "[ ]dev" matches at 6, the space.
               If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And Not indexOfPrefixText = 0) Then
                 Dim regex As New Regex(AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                 If regex.IsMatch(resultItem) Then
                    indexOfPrefixText = regex.Match(resultItem).Index
                    wordStartsWithSearchStringFound = True
                 End If                  
                 

                 ' When the match starts on a character other than a space, such as "/" in
                 ' "C#/Java" with separator "/", the \S* pattern moves the start back to the
                 ' beginning of that run of characters. In this example that is index 0.
                 If indexOfPrefixText >= 0 AndAlso resultItem(indexOfPrefixText).ToString <> " " Then
                   Dim regEx2 As New Regex("\S*" + AutoTypeAheadWordSeparators + Regex.Escape(prefixText), RegexOptions.IgnoreCase)
                   If regEx2.IsMatch(resultItem) Then
                      indexOfPrefixText = regEx2.Match(resultItem).Index
                      wordStartsWithSearchStringFound = True
                   End If

                 End If
                 
              End If
              ' Accepted when the prefix starts the item, when a word start was found, or in
              ' anywhere mode. Any other case adds nothing.
              If (indexOfPrefixText = 0 Or wordStartsWithSearchStringFound Or StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                  'regular search
                  If (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring")) Then
                     Dim myRegex2 As New Regex("\S*" + Regex.Escape(prefixText), RegexOptions.IgnoreCase)

                     If (StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring")) Then
                        If myRegex2.IsMatch(resultItem) Then
                           indexOfPrefixText = myRegex2.Match(resultItem).Index
                           wordStartsWithSearchStringFound = True
                        End If
                     End If
                     
                     If Len(resultItem) - indexOfPrefixText <= columnLength Then
                        If indexOfPrefixText = 0 Then
                           displayText = resultItem
                        Else
                           displayText = resultItem.Substring(indexOfPrefixText)
                        End If
                     Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefixText, indexOfPrefixText + columnLength, StringUtils.Direction.Forward)
                     End If
                  ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring")) Then
                     ' Centres the match. CInt rounds half to even, so columnLength 20 gives 10
                     ' and 15 gives 8. If the item fits, all of it is shown. A match near the end
                     ' shows the last columnLength characters. A match within the first
                     ' half-column starts at 0. Otherwise, for length 100, index 50 and column 20,
                     ' the window is 40–60, widened to whole words.
                     Dim startStrLength As Integer = CInt(columnLength / 2)
                     If Len(resultItem) <= columnLength Then   'If the result item has a length less than the column, then display everything in the column
                        displayText = resultItem 
                     Else
                        If ((indexOfPrefixText + Len(prefixText) >= Len(resultItem) - 1) OrElse (Len(resultItem) - indexOfPrefixText < startStrLength)) Then   'Just display the last "columnLength" characters in the column if the search text is at the end of result item
                           displayText = StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, StringUtils.Direction.Backward)
                        Else
                           If indexOfPrefixText - startStrLength <= 0 Then
                              displayText = StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, StringUtils.Direction.Forward)
                           Else
                              displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefixText - startStrLength, indexOfPrefixText - startStrLength + columnLength, StringUtils.Direction.Both)
                           End If
                        End If
                     End If
                  ElseIf (StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring")) Then
                     ' Ends the window at the first whitespace after the matched text. Example:
                     ' "Senior Software Developer", prefix "soft": the match is at 7, endOfMatch
                     ' is max(11, 8) = 11, and the next space is at 15. Since 15 is no more than
                     ' 20, the result is "Senior Software".
                     Dim myRegex5 As New Regex("\s", RegexOptions.IgnoreCase)

                     Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(indexOfPrefixText, 0), StringComparison.CurrentCultureIgnoreCase)
                     If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), indexOfPrefixText + 1) Else endOfMatch = indexOfPrefixText + 1
                     If myRegex5.IsMatch(resultItem, endOfMatch) Then
                        indexOfPrefixText = myRegex5.Match(resultItem, endOfMatch).Index
                     Else
                        indexOfPrefixText = resultItem.Length
                     End If
                     
                     ' Keeps the end point within the string, so Substring can't run past it.
                     If indexOfPrefixText > (Len(resultItem)) Then
                        indexOfPrefixText = Len(resultItem)
                     End If

                     If indexOfPrefixText <= columnLength Then
                        displayText = resultItem.Substring(0, indexOfPrefixText)
                     Else
                        displayText = StringUtils.GetSubstringWithWholeWords(resultItem, indexOfPrefixText - columnLength, indexOfPrefixText, StringUtils.Direction.Backward)
                     End If
                  End If

                  ' Trimming to whole words can cut the prefix out of the window. In that case
                  ' nothing is added.
                  Dim indexOfText As Integer = displayText.IndexOf(prefixText, StringComparison.CurrentCultureIgnoreCase)
                  'Removed newlines from result string.
                  If indexOfText < 0 Then
                     Return False
                  End If

                  ' Cuts at the first line break after the match. CRLF is listed before LF, so a
                  ' CRLF pair is matched as one break.
                  Dim myRegex3 As New Regex("(" + Chr(13) & Chr(10) + "|" + Chr(10) + ")", RegexOptions.IgnoreCase)
                  Dim startIndex As Integer = -1
                  If myRegex3.IsMatch(displayText, indexOfText) Then
                     startIndex = myRegex3.Match(displayText, indexOfText).Index
                  End If
                  
                  If startIndex > -1 Then
                     displayText = displayText.Substring(0, startIndex)
                  End If

                  ' A right-to-left search from the match start finds the last line break before
                  ' it. Skipping that break's length (1 or 2) leaves only the line that contains
                  ' the match.
                  Dim myRegex4 As New Regex("(" + Chr(13) & Chr(10) + "|" + Chr(10) + ")", RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                  Dim lastIndex As Integer = -1
                  If myRegex4.IsMatch(displayText, indexOfText) Then
                     lastIndex = myRegex4.Match(displayText, indexOfText).Index
                  End If
                  
                  If lastIndex > -1 Then
                     displayText = displayText.Substring(lastIndex + myRegex4.Match(displayText, indexOfText).Length)
                  End If

                  'End Removed newlines from result string.
                  If Not String.IsNullOrEmpty(displayText) AndAlso Not resultList.Contains(displayText) Then
                     resultList.Add(displayText)
                     isTermAddedInList = True
                  End If

               End If
            
            Return isTermAddedInList
         End Function
      
        ''' <summary>
        ''' Empty hook. SaveData calls it before GetUIData.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub
    
        ''' <summary>
        ''' New records are not deleted. Otherwise RecordUniqueId, the XML key set by DataBind and
        ''' kept in ViewState, is parsed back into a key and the row is deleted.
        ''' </summary>
        Public Overridable Sub Delete()
            ' Load the record that we are going to save the fields into.  
            ' This function also ensures that we are not allowing someone
            ' to save a record type for which they don't have access, or
            ' trick the application into updating a record for which they 
            ' do not have edit access.
          
            If Me.IsNewRecord Then
                Return
            End If

            ' Create a key value that can be used to find this record in the database
            Dim pkValue As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
                   
            PositionsTable.DeleteRecord(pkValue)
                
        End Sub

#End Region

#Region "State Management"

      
    ''' <summary>
    ''' Runs inside a transaction that the Finally block always ends. It reloads and rebinds only
    ''' when the page is refreshed or the data changed or was reset, and skips that when an error
    ''' was flagged. Any exception is shown as a JavaScript alert.
    ''' </summary>
    Protected Overridable Sub Control_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        Try
                
            DbUtils.StartTransaction

            Me.RegisterPostback()
                      
              ' ErrorOnPage is set, for example, by DialogEditButton_Click on failure, so the
              ' control isn't rebound over the error.
              If Not Me.Page.ErrorOnPage = True AndAlso (Me.Page.IsPageRefresh = True OR Me.DataChanged = True OR Me.ResetData = True) Then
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
    ''' Pass-through overrides, left as places for derived classes to add their own session state.
    ''' </summary>
    Protected Overrides Sub SaveControlsToSession()
      MyBase.SaveControlsToSession
    
    End Sub

    Protected Overrides Sub ClearControlsFromSession()
      MyBase.ClearControlsFromSession
    
    End Sub

    ''' <summary>
    ''' Runs after base ViewState is restored. Missing or blank entries leave IsNewRecord and
    ''' CheckSum unchanged. Boolean.Parse accepts "True" or "False", which is what SaveViewState
    ''' writes.
    ''' </summary>
    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
       
        Dim myIsNewRecord As String = CStr(ViewState("IsNewRecord"))
        If myIsNewRecord IsNot Nothing AndAlso myIsNewRecord.Trim <> "" Then
            Me.IsNewRecord = Boolean.Parse(myIsNewRecord)
        End If
        
        Dim myCheckSum As String = CStr(ViewState("CheckSum"))    
        If myCheckSum IsNot Nothing AndAlso myCheckSum.Trim <> "" Then
            Me.CheckSum = myCheckSum
        End If
        
    End Sub

    ''' <summary>
    ''' The values must be written before the base call serializes ViewState; writing them afterward
    ''' would not persist them.
    ''' </summary>
    Protected Overrides Function SaveViewState() As Object
              
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString()
        ViewState("CheckSum") = Me.CheckSum
        Return MyBase.SaveViewState

    End Function

#End Region

#Region "Container Button Handlers"

        ''' <summary>
        ''' Empty hook called from DataBind.
        ''' </summary>
        Public Overridable Sub SetDialogEditButton()
     
        End Sub

        
        ''' <summary>
        ''' Redirects to the edit page for this record. The {PK} placeholder is expanded from the
        ''' current record, and RedirectStyle is carried along. On any error it rolls back, flags
        ''' the page, shows an alert and stays on the page.
        ''' </summary>
        Public Overridable Sub DialogEditButton_Click(sender As Object, args As ImageClickEventArgs)                             
            ' Compose the redirection URL         
            Dim url As String ="../Positions/Edit-Positions.aspx?Positions={PK}"
        
          ' A missing value is Nothing, and in VB Nothing equals "", so nothing is appended.
          If Me.Page.Request("RedirectStyle") <> "" Then
              url += "&RedirectStyle=" & Me.Page.Request("RedirectStyle")
          End If 
        
          Dim shouldRedirect As Boolean = True
          Dim errMsg As String = ""
          Try
            
            DbUtils.StartTransaction
        
            ' Evaluate any expressions for URL           
            ' Call ModifyRedirectURL to add any parameters to the redirect
            ' url.
            url = ModifyRedirectUrl(url, "", True)

            url = Me.Page.ModifyRedirectUrl(url, "", True)
        
          Catch ex as Exception
              Me.Page.RollBackTransaction(sender)
              shouldRedirect = False
              Me.Page.ErrorOnPage = True 
            
              BaseClasses.Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
          Finally
            DbUtils.EndTransaction
          End Try
          
          ' Runs after the Finally block has ended the transaction, so the redirect never leaves
          ' it open.
          If shouldRedirect Then
              Me.Page.ShouldSaveControlsToSession = True
              Me.Page.Response.Redirect(url)
          End If
        
        End Sub

#End Region

#Region "Properties"


    ''' <summary>
    ''' A Hashtable exposed for derived code. Each instance starts with an empty one.
    ''' </summary>
    Public Overridable Property PreviousUIData() As Hashtable
        Get
            Return Me._PreviousUIData
        End Get
        
        Set(Value As Hashtable)
            Me._PreviousUIData = value
        End Set
        
    End Property
    Private _PreviousUIData As New Hashtable


    ''' <summary>
    ''' Kept in ViewState under a class-specific key. It holds the record key in XML form.
    ''' </summary>
    Public Property RecordUniqueId() As String
        Get
            Return CStr(ViewState("BasePositionsRecordControl_Rec"))
        End Get
        Set(Value As String)
            ViewState("BasePositionsRecordControl_Rec") = value
        End Set
    End Property


    ''' <summary>
    ''' Typed view of the base field. CType throws if the field holds a record of another type.
    ''' </summary>
    Public Property DataSource() As PositionsRecord
        Get
            Return CType(Me._DataSource, PositionsRecord)
        End Get
        Set(Value As PositionsRecord)
            Me._DataSource = Value
        End Set
    End Property
    
     
  ''' <summary>
  ''' Round-trips through ViewState in SaveViewState and LoadViewState.
  ''' </summary>
  Public Overridable Property CheckSum() As String 
    Get
      Return Me._checkSum
    End Get
    Set(Value As String)
      Me._checkSum = value
    End Set
  End Property
  Private _checkSum As String
    
    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Set (Value As Integer)
            _TotalPages= Value
        End Set
    End Property
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Set (Value As Integer)
            _PageIndex= Value
        End Set
    End Property
    Private _PageIndex As Integer

    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Set (Value As Integer)
            _PageSize= Value
        End Set
    End Property
    Private _PageSize As Integer

    ''' <summary>
    ''' Recomputes TotalPages using floating-point division. For example, 45 records with PageSize
    ''' 10 gives Ceiling(4.5) = 5. When PageSize is 0 or less, TotalPages is left unchanged.
    ''' </summary>
    Public Property TotalRecords() As Integer
        Get
            Return _TotalRecords
        End Get
        Set (Value As Integer)

            If PageSize > 0 Then
                TotalPages = CInt(System.Math.Ceiling(Value / PageSize))
            End If

            _TotalRecords = Value
        End Set
    End Property
    Private _TotalRecords As Integer
    
    Public Property DisplayLastPage() As Boolean
        Get
            Return _DisplayLastPage
        End Get
        Set (Value As Boolean)
            _DisplayLastPage = value
        End Set
    End Property
    Private _DisplayLastPage As Boolean
    
    
  
    ''' <summary>
    ''' Looks the child up by ID on every access, searching recursively. The result is Nothing if no
    ''' such control exists, and CType throws if it has another type.
    ''' </summary>
    Public ReadOnly Property DialogEditButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "DialogEditButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
   
    
    Public ReadOnly Property Photo() As System.Web.UI.WebControls.Image
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Photo"), System.Web.UI.WebControls.Image)
        End Get
    End Property
    
    Public ReadOnly Property PhotoLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "PhotoLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property Title() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    Public ReadOnly Property Title1() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title1"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property TitleLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "TitleLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property


  ''' <summary>
  ''' Expands URL expressions through the page, with this control as the context.
  ''' </summary>
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean) As String    
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me)
  End Function
  
  Public Overrides Function ModifyRedirectUrl(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
    Return Me.Page.EvaluateExpressions(url, arg, bEncrypt, Me, includeSession)
  End Function
  
  ''' <summary>
  ''' Errors from GetRecord are swallowed. A URL containing "{" needs a record, so with none a
  ''' localized error is thrown. A URL without placeholders is expanded even with no record.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean) As String    
      Dim rec As PositionsRecord = Nothing
    
      Try
          rec = Me.GetRecord
      Catch
      End Try
    
      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
    
      Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
  End Function
  
  ''' <summary>
  ''' When includeSession is False, False is passed through, so session values are left out of the
  ''' expansion.
  ''' </summary>
  Public Overrides Function EvaluateExpressions(url As String, arg As String, bEncrypt As Boolean, includeSession As Boolean) As String
  
      Dim rec As PositionsRecord = Nothing
      
      Try
          rec = Me.GetRecord
      Catch
      End Try

      If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
        ' Localization.
        Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
      End If
      
      If (includeSession) Then        
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt)
      Else
          Return Me.EvaluateExpressions(url, arg, rec, bEncrypt, False)      
      End If
  End Function


  ''' <summary>
  ''' Uses DataSource when it is set, otherwise fetches by RecordUniqueId, and throws a localized
  ''' error when neither is available.
  ''' </summary>
  Public Overridable Function GetRecord() As PositionsRecord
  
      If Me.DataSource IsNot Nothing Then
          Return Me.DataSource
      End If
        
      If Not Me.RecordUniqueId Is Nothing Then
          Return PositionsTable.GetRecord(Me.RecordUniqueId, True)
      End If
      
      ' Localization.
      Throw New Exception(Page.GetResourceValue("Err:RetrieveRec", "JobApplicationSystem"))
  End Function


  ''' <summary>
  ''' Hides the base Page with the application page type. CType throws if the control is placed on a
  ''' page of another type.
  ''' </summary>
  Public Shadows ReadOnly Property Page() As BaseApplicationPage
      Get
          Return CType(MyBase.Page,BaseApplicationPage)
      End Get
  End Property

#End Region

End Class

End Namespace
