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

#End Region

  
Namespace Controls.Add_Positions_Mobile

#Region "Section 1: Do not modify this section."

''' <summary>
''' Record control for one PositionsRecord. It binds Title0 and Image to text boxes, saves or
''' deletes the record, and supplies formula and type-ahead helpers.
''' </summary>
Public Class BasePositionsRecordControl
        Inherits BaseApplicationRecordControl

#End Region

#Region "Section 2: You may copy this section into your class, and then modify it"


        ''' <summary>
        ''' AddressOf on an Overridable method dispatches virtually. A derived class's
        ''' EvaluateFormula override is therefore the one this delegate calls.
        ''' </summary>
        Public EvaluateFormulaDelegate As BaseClasses.Data.DataSource.EvaluateFormulaDelegate = AddressOf EvaluateFormula

    Private _PreviousUIData As New System.Collections.Hashtable
    
        Private _checkSum As String
        Private _TotalPages As Integer
        Private _PageIndex As Integer
        Private _PageSize As Integer
        Private _TotalRecords As Integer
        Private _DisplayLastPage As Boolean

#Region "Event Handlers"


    Protected Overridable Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

    Protected Overridable Sub Control_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Setup the event handlers.
        
            
                    AddHandler Me.CancelButton.Click, AddressOf CancelButton_Click

                    AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
        
                    AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
        
    End Sub

    Public Overridable Sub LoadData()
        ' Read data from database. Returns an array of records that can be assigned
        ' to the DataSource table.
        If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
            ' Once DataBind has stored the record's key, later loads go by that key and the query
            ' string is no longer read.
            Me.DataSource = BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
            Return
        End If
        Dim wc As WhereClause = CreateWhereClause()
        If wc Is Nothing _
                OrElse wc.RunQuery = False Then
            ' Initialize an empty object.
            Me.DataSource = New PositionsRecord
            Return
        End If

        ' The WhereClause was created when the record was initialized or from filter/search
        ' (so DBUtils.GetRecords is OK), but if it's changed, this should be likely
        ' changed to PositionsTable.GetRecords.
        Dim recordList As PositionsRecord() = BasePositionsTable.GetRecords(wc, Nothing, 0, 2)
        If recordList.Length = 0 Then
            ' With no match, DataSource is left as it was and may be Nothing. DataBind then
            ' returns without setting controls.
            wc.RunQuery = False
            Return
        End If

        ' Initialize the DataSource with the retrieved record.
        Me.DataSource = CType(BaseRecord.Copy(recordList(0), False), PositionsRecord)
    End Sub


    Overrides Sub DataBind()
        ' The DataBind method binds the user interface controls to the values from
        ' the database record. This is done by called the SetControlValue methods. These
        ' methods are separated to allow them to be overridden in the default class.
        MyBase.DataBind()

        ' Session-saved control values are cleared on every bind, even when there is no record to
        ' show.
        Me.ClearControlsFromSession()

        ' Make sure that the DataSource is initialized.
        If Me.DataSource Is Nothing Then
            Return
        End If

        Me.SetImage()
        Me.SetImageLabel()
        
        Me.SetTitle()
        Me.SetTitleLabel()
        
        
        Me.SetCancelButton()
        
              
        ' IsNewRecord stays True unless the bound record already exists in the database. Delete
        ' relies on this flag to do nothing for unsaved records.
        Me.IsNewRecord = True
        If Me.DataSource.IsCreated Then
            Me.IsNewRecord = False
                
            If Me.DataSource.GetID IsNot Nothing Then
                ' Storing the key in ViewState lets Delete and later postbacks find this record
                ' without the query string.
                Me.RecordUniqueId = Me.DataSource.GetID.ToXmlString()
            End If
        End If
    End Sub

#End Region

#Region "Control Methods"

    Public Overridable Sub SetImage()
        ' Setup the Image control.
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.ImageSpecified Then
                
                        Dim formattedValue As String = Me.DataSource.Format(BasePositionsTable.Image)
                        Me.Image.Text = formattedValue
                        
            Else
                
                ' A record without an Image value shows the column's formatted default, so the box
                ' is never left unset.
                Me.Image.Text = BasePositionsTable.Image.Format(BasePositionsTable.Image.DefaultValue)
                
            End If
            
                    AddHandler Me.Image.TextChanged, AddressOf Image_TextChanged
        
            
    End Sub

    Public Overridable Sub SetTitle()
        ' Setup the Title control.
            
            If Not Me.DataSource Is Nothing AndAlso Me.DataSource.Title0Specified Then
                
                        Dim formattedValue As String = Me.DataSource.Format(BasePositionsTable.Title0)
                        Me.Title.Text = formattedValue
                        
            Else
                
                ' A record without a Title0 value shows the column's formatted default, so the box
                ' is never left unset.
                Me.Title.Text = BasePositionsTable.Title0.Format(BasePositionsTable.Title0.DefaultValue)
                
            End If
            
                    AddHandler Me.Title.TextChanged, AddressOf Title_TextChanged
        
            
    End Sub

    Public Overridable Sub SetImageLabel()
        ' Setup the ImageLabel control.
        
    End Sub

    Public Overridable Sub SetTitleLabel()
        ' Setup the TitleLabel control.
        
    End Sub

    

    
    
    Public Overridable Sub ResetControl()
        
    End Sub
        
    
    
    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean, ByVal e As FormulaEvaluator) As String
        ' This function is passed an formula and returns the value of the formula.
        ' The connector uses this to evaluate calculated fields, formula validators,
        ' and SQL expressions.

        ' Replace standard formula expressions ({x}) and evaluate the formula
        If e Is Nothing Then
            e = New FormulaEvaluator(Nothing)
        End If
        ' The evaluator may be passed in and reused. Its variables are cleared first so that
        ' values from an earlier call do not leak into this one.
        e.Variables.Clear()
        If Not variables Is Nothing Then
            Dim enum2 As System.Collections.Generic.IEnumerator(Of KeyValuePair(Of String, Object)) = variables.GetEnumerator
            Do While enum2.MoveNext
                e.Variables.Add(enum2.Current.Key, enum2.Current.Value)
            Loop
        End If
        If (dataSourceForEvaluate Is Nothing) Then
            ' With no record passed in, the formula is evaluated against this control's current
            ' record.
            e.DataSource = Me.DataSource
        Else
            e.DataSource = dataSourceForEvaluate
        End If
        e.CallingControl = Me
        Dim result As Object = e.Evaluate(formula)

        ' Format the results and return
        If result Is Nothing Then
            ' A formula that evaluates to Nothing is shown as an empty string rather than raising
            ' an error.
            Return ""
        End If
        If Not String.IsNullOrEmpty(format) Then
            ' A caller-supplied format is applied only when the formula does not call Format(
            ' itself. This keeps a value from being formatted twice. For example, "Format(x, ...)"
            ' is returned as evaluated.
            If String.IsNullOrEmpty(formula) OrElse formula.IndexOf("Format(") < 0 Then
                Return JobApplicationSystem.Data.BaseFormulaUtilsGEN.Format(result, format)
            End If
        End If
        Return result.ToString
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal includeDS As Boolean) As String
        ' includeDS defaults to True in every overload except the one that takes it directly.
        Return EvaluateFormula(formula,dataSourceForEvaluate,format,variables,includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object)) As String
        Return EvaluateFormula(formula,dataSourceForEvaluate,format,variables,True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String) As String
        Return EvaluateFormula(formula,dataSourceForEvaluate,format,Nothing,True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal variables As System.Collections.Generic.IDictionary(Of String, Object), ByVal e As FormulaEvaluator) As String
        Return EvaluateFormula(formula,dataSourceForEvaluate,Nothing,variables,True,e)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord) As String
        Return EvaluateFormula(formula,dataSourceForEvaluate,Nothing,Nothing,True, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal includeDS As Boolean) As String
        Return EvaluateFormula(formula,Nothing,Nothing,Nothing,includeDS, Nothing)
    End Function

    Public Overridable Function EvaluateFormula(ByVal formula As String) As String
        Return EvaluateFormula(formula,Nothing,Nothing,Nothing,True, Nothing)
    End Function


    Public Overridable Sub RegisterPostback()
        ' The ASP.NET web form doesn't have event handlers for the links or push buttons.
        ' So, instead we track this at the record level, and implement the postbacks as
        ' a client side form submit. In this method, we are evaluating if a button on this record
        ' caused the form submit, and processing it.
        
    End Sub


  Public Overridable Sub SaveData()
        ' The SaveData method is called by the Save button event handler or by
        ' the containing table control.

        Me.LoadData()
        
        Me.Validate()
        Me.GetUIData()

        ' The database is written only when parsing changed at least one value.
        If Me.DataSource.IsAnyValueChanged Then
            ' Save data to database.
            Me.DataSource.Save()
        End If

            ' Both flags are set even when nothing was saved, so PreRender reloads and rebinds the
            ' record.
            Me.DataChanged = True
            Me.ResetData = True
    End Sub

    Public Overridable Sub GetUIData()
        ' The GetUIData method gets the data from the user interface controls
        ' and places them in the database record. Note: it does not save the
        ' data to the database.

        
        Me.GetImage()
        
        Me.GetTitle()
        
    End Sub

    Public Overridable Sub GetImage()
        ' Update the data source Image with data from the UI.
        Me.DataSource.Parse(Me.Image.Text, BasePositionsTable.Image)
        
    End Sub
    
    Public Overridable Sub GetTitle()
        ' Update the data source Title0 with data from the UI.
        Me.DataSource.Parse(Me.Title.Text, BasePositionsTable.Title0)
        
    End Sub
    

    Public Overridable Function CreateWhereClause() As WhereClause
        ' In this page, the WhereClause is created from query string.

           Dim wc As WhereClause
           Dim qs As String

            ' Change this to true to build a record based on other criteria.
            Dim defaultBuildFromOtherCriteria As Boolean = False

            ' Clear the inner filter.
            PositionsTable.Instance.InnerFilter = Nothing

            wc = New WhereClause()
            ' Because a where clause passed through the query string may be encrypted, decrypt the value.
            qs = Me.Page.Request.QueryString("Positions")
            If qs Is Nothing OrElse qs.Trim = "" Then

                ' A missing value, or one that decrypts to an empty string, returns Nothing.
                ' LoadData then shows a new empty record.
                Return Nothing
            End If
            qs = Me.Page.Decrypt(qs)
            ' Empty string indicates not to build a record from query string
            If qs Is Nothing OrElse qs.Trim = "" Then

                Return Nothing
            End If
            ' The decrypted key is kept in session under a name specific to this page.
            HttpContext.Current.Session("QueryString in Add-Positions-Mobile") = qs
            ' Convert the decrypted value to a where key, from XML format if needed.
            If KeyValue.IsXmlKey(qs) Then
                Dim pkValue As KeyValue = KeyValue.XmlToKey(qs)
                wc.iAND(BasePositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, pkValue.GetColumnValueString(BasePositionsTable.ID0))
            Else
                wc.iAND(BasePositionsTable.ID0, BaseFilter.ComparisonOperator.EqualsTo, qs)
            End If

        Return wc
    End Function

    Public Overridable Function CreateWhereClause(ByVal searchText As String, ByVal fromSearchControl As String, ByVal AutoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String) As WhereClause
        ' Clear the inner filter.
        PositionsTable.Instance.InnerFilter = Nothing
        Dim wc As WhereClause = New WhereClause()

            Dim isPreDefinedSearchForSearchCriteria As Boolean = False
            Dim ApplicationRelativeVirtualPath As String = CType(HttpContext.Current.Session("AppRelativeVirtualPath"), String)
            

                ' This overload always returns an empty WhereClause, so no search condition is
                ' applied.
                Return wc

    End Function


    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList) As Boolean
        ' HTML is not stripped unless the caller asks for it.
        Return FormatSuggestions(prefixText, resultItem, columnLength, AutoTypeAheadDisplayFoundText, autoTypeAheadSearch, AutoTypeAheadWordSeparators, resultList, False)
    End Function


    ' This version of the FormatSuggestions method handles HTML content specially
    Public Overridable Function FormatSuggestions(ByVal prefixText As String, ByVal resultItem As String, ByVal columnLength As Integer, ByVal AutoTypeAheadDisplayFoundText As String, ByVal autoTypeAheadSearch As String, ByVal AutoTypeAheadWordSeparators As String, ByVal resultList As ArrayList, ByVal stripHTML As Boolean) As Boolean
        ' Surpress any HTML tags or entities such as &nbsp; and watch out for them while displaying search text, get item length
        If stripHTML Then
            ' Tags and entities are removed from both strings so that positions and lengths are
            ' measured on the visible text.
            prefixText = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(prefixText)
            resultItem = BaseClasses.Utils.StringUtils.ConvertHTMLToPlainText(resultItem)
        End If
        ' The comparison is case-insensitive under the current thread culture. A result of -1
        ' means the prefix does not occur in resultItem at all.
        Dim foundItemPos As Integer = resultItem.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture).IndexOf(prefixText.ToUpper(System.Threading.Thread.CurrentThread.CurrentCulture))
        Dim rval As Boolean = False
        Dim matchedString As String = ""
        Dim prefixTextFound As Boolean = False
        Dim prevCharIsSpace As Boolean = False

        ' Search for String after repective word separators
        If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("wordsstartingwithsearchstring") And foundItemPos <> 0 Then
            ' If the prefixText is not found at starting of some word then afterwards search for that word itself
            Dim regexwordSep As New System.Text.RegularExpressions.Regex(AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Set prefixTextFound to true when prefixText is found at starting of a word
            If regexwordSep.IsMatch(resultItem) Then
                foundItemPos = regexwordSep.Match(resultItem).Index
                prefixTextFound = True
            End If
            ' Set prevCharIsSpace to true when the current word is preceded by a space, prevCharIsSpace logic is No longer used
            If foundItemPos >= 0 AndAlso Not resultItem.Chars(foundItemPos).ToString = " " Then
                Dim regexSP As New System.Text.RegularExpressions.Regex("\S*" & AutoTypeAheadWordSeparators & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If regexSP.IsMatch(resultItem) Then
                    foundItemPos = regexSP.Match(resultItem).Index
                    prefixTextFound = True
                End If
            End If
        End If

        ' A suggestion is built only when the prefix starts the item, was found at a word start,
        ' or the search mode accepts a match anywhere.
        If foundItemPos = 0 Or prefixTextFound Or BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
            ' based on the setting of searchText, find the appropritate String position
            If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atbeginningofmatchedstring") Then
                Dim autoTypeAheadMatchSP As New System.Text.RegularExpressions.Regex("\S*" & System.Text.RegularExpressions.Regex.Escape(prefixText), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If BaseClasses.Utils.StringUtils.InvariantLCase(autoTypeAheadSearch).Equals("anywhereinstring") Then
                    If autoTypeAheadMatchSP.IsMatch(resultItem) Then
                        foundItemPos = autoTypeAheadMatchSP.Match(resultItem).Index
                        prefixTextFound = True
                    End If
                End If
                ' The rest of the item from the match onward fits in the column. For example, with
                ' length 30, position 12 and columnLength 20, 18 characters remain, so they are
                ' shown as they are. Otherwise a window of whole words starting at the match is
                ' taken.
                If (Len(resultItem) - foundItemPos) <= columnLength Then
                    If foundItemPos = 0 Then
                        ' If the found start position is 0 then starting displaying from first characeter
                        matchedString = resultItem
                    Else
                        ' If at the end correct displaying of String width is possible, then adjust foundItemPos to show full width
                        matchedString = resultItem.Substring(foundItemPos)
                    End If
                Else
                    matchedString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundItemPos, foundItemPos + columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("inmiddleofmatchedstring") Then
                ' VB rounds the Double from "/" to the nearest even integer, so columnLength 25
                ' gives 12 and columnLength 27 gives 14. This half-width is how far the display
                ' window reaches on each side of the match.
                Dim displayInMiddleLength As Integer = CType(columnLength / 2, Integer)
                If Len(resultItem) <= columnLength Then
                    ' If the length of result is less than or equal to column length i.e the whole resultItem string can be displayed, then display it
                    matchedString = resultItem
                ElseIf foundItemPos + Len(prefixText) >= Len(resultItem) - 1 OrElse Len(resultItem) - foundItemPos < displayInMiddleLength Then
                    ' If the string is already at the end then the whole string cannot be displayed in the middle and hence display the last columnLength part of string only.
                    matchedString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, Len(resultItem) - 1 - columnLength, Len(resultItem) - 1, BaseClasses.Utils.StringUtils.Direction.Backward)
                ElseIf foundItemPos <= displayInMiddleLength Then
                    ' If the foundItemPos is near the begining then display the columnLength part from begining
                    matchedString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, 0, columnLength, BaseClasses.Utils.StringUtils.Direction.Forward)
                Else
                    ' If the foundItemPos is near middle then first try finding if the String can be displayed in the middle
                    matchedString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundItemPos - displayInMiddleLength, foundItemPos - displayInMiddleLength + columnLength, BaseClasses.Utils.StringUtils.Direction.Both)
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadDisplayFoundText).Equals("atendofmatchedstring") Then
                Dim wordEnd As New System.Text.RegularExpressions.Regex("\s", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' The end of the display is moved to the first whitespace after the end of the match.
                ' For "Senior Java Developer" with a match at 7, the next space is at 11, so
                ' "Senior Java" is shown when 11 is no more than columnLength. With no later
                ' whitespace, the whole item is used.
                Dim endOfMatch As Integer = resultItem.IndexOf(prefixText, Math.Max(foundItemPos, 0), System.StringComparison.CurrentCultureIgnoreCase)
                If endOfMatch >= 0 Then endOfMatch = Math.Max(endOfMatch + Len(prefixText), foundItemPos + 1) Else endOfMatch = foundItemPos + 1
                If wordEnd.IsMatch(resultItem, endOfMatch) Then
                    foundItemPos = wordEnd.Match(resultItem, endOfMatch).Index
                Else
                    foundItemPos = resultItem.Length
                End If
                ' The end position is kept within the string so that Substring cannot go past it.
                If foundItemPos > Len(resultItem) Then
                    foundItemPos = Len(resultItem)
                End If
                If foundItemPos <= columnLength Then
                    ' If the found position is less than column width then starting from begining, up to found position display the resultItem
                    matchedString = resultItem.Substring(0, foundItemPos)
                Else
                    matchedString = BaseClasses.Utils.StringUtils.GetSubstringWithWholeWords(resultItem, foundItemPos - columnLength, foundItemPos, BaseClasses.Utils.StringUtils.Direction.Backward)
                End If
            End If
            ' if the prefixText is not found till endOfString, continue
            ' Now prevent any word having newline i.e. "\n" from the begining of the suggestion, so trim the leading part of the suggestion text
            Dim foundPosition As Integer = matchedString.IndexOf(prefixText, System.StringComparison.CurrentCultureIgnoreCase)
            If foundPosition < 0 Then
                Return False
            End If
            Dim showRegEx As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim start As Integer = -1
            ' Text is cut at the first line break found at or after the prefix, so a suggestion
            ' never runs onto the next line.
            If showRegEx.IsMatch(matchedString, foundPosition) Then
                start = showRegEx.Match(matchedString, foundPosition).Index
            End If
            If start > -1 Then
                matchedString = matchedString.Substring(0, start)
            End If
            ' Now prevent any word having newline i.e. "\n" from the end of the suggestion, so trim the trailing part of the suggestion text
            Dim showRegExRevSearch As New System.Text.RegularExpressions.Regex("(" & vbCrLf & "|" & vbLf & ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.RightToLeft)
            Dim last As Integer = -1

            ' RightToLeft searches leftward from the prefix position and finds the last line break
            ' before it. Everything up to and including that break is dropped.
            If showRegExRevSearch.IsMatch(matchedString, foundPosition) Then
                last = showRegExRevSearch.Match(matchedString, foundPosition).Index
            End If
            If last > -1 Then
                ' The match length is added so that both characters of a CRLF break, or the single
                ' LF, are removed. Otherwise they would start the suggestion.
                matchedString = matchedString.Substring(last + showRegExRevSearch.Match(matchedString, foundPosition).Length)
            End If

            'I found the text, remove any newlines in the text
            'NOTE: we don't support multiline text in the control itself
            If Not String.IsNullOrEmpty(matchedString) AndAlso Not resultList.Contains(matchedString) Then
                resultList.Add(matchedString)
                rval = True
            End If
        End If
        Return rval
    End Function

    

    Public Overridable Sub Validate()
        ' Write your own validation logic in a partial class and override
        ' this method and modify the IsValid field accordingly.

    End Sub
    
    Public Overridable Sub Delete()
        ' Delete the data from the database.
        If Me.IsNewRecord Then
            Return
        End If
        ' The key is rebuilt from the XML that DataBind stored in RecordUniqueId.
        Dim recToDelete As KeyValue = KeyValue.XmlToKey(Me.RecordUniqueId)
        BasePositionsTable.DeleteRecord(recToDelete)
    End Sub

    Protected Overridable Sub Control_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' This event occurs just before the control is rendered.
        Try
            ' LoadData and DataBind run inside one transaction. EndTransaction in Finally runs
            ' even when they throw.
            DbUtils.StartTransaction
            Me.RegisterPostback()
            ' Reloading is skipped when the page already has an error, so the user's entered
            ' values are not overwritten.
            If Not Me.Page.ErrorOnPage AndAlso (Me.Page.IsPageRefresh OrElse Me.DataChanged OrElse Me.ResetData) Then
                ' Re-load the data and update the web page if necessary. This is typically done
                ' during postback events. During the save and delete server events this code does
                ' not execute because the DataChanged and ResetData flags will be false (they are
                ' set to true only in the Load event handler and the Delete handler). In this scenario
                ' you want to re-use the previously loaded DataSource.
                '
                ' In addition, this code does not execute if the page is in reset mode.
                ' If no data has changed, why bother calling LoadData and DataBind again, since
                ' PreRender is executed on every postback, even events like next page and sort that
                ' do not change any data. You can optimize the performance by setting the DataChanged
                ' flag to True only in the event handlers that change the data, and add an OrElse
                ' condition with that flag to this If statement.
                Me.LoadData()
                Me.DataBind()
            End If
         Catch ex As Exception
             ' Any failure is shown to the user as a script alert instead of ending the request.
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


    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
		MyBase.LoadViewState(savedState)
        Dim shortViewStateValue As String


        shortViewStateValue = CType(ViewState("IsNewRecord"), String)
            ' Values are stored as strings. A missing or blank entry leaves the current value
            ' unchanged.
            If Not shortViewStateValue Is Nothing AndAlso shortViewStateValue.Trim <> "" Then
                Me.IsNewRecord = Boolean.Parse(shortViewStateValue)
            End If


        shortViewStateValue = CType(ViewState("CheckSum"), String)
            If Not shortViewStateValue Is Nothing AndAlso shortViewStateValue.Trim <> "" Then
                Me.CheckSum = (shortViewStateValue)
            End If


    End Sub

    Protected Overrides Function SaveViewState() As Object
        ' These entries are written before calling the base method so that they are included in
        ' the state it returns.
        ViewState("IsNewRecord") = Me.IsNewRecord.ToString
        ViewState("CheckSum") = Me.CheckSum

        Return MyBase.SaveViewState()
    End Function


    Public Overridable Sub SetCancelButton()
        ' Setup the CancelButton.
    
    End Sub
    
    
    Public Overridable Sub CancelButton_Click(ByVal sender As Object, ByVal args As ImageClickEventArgs)
        ' Handle the Click event of the CancelButton.
        Dim TransactionIsSuccessful As Boolean = True
        Dim errorMessage As String = ""
        

        Try
                
                
        ' In VB a missing request value compares equal to "", so a redirect happens unless a
        ' non-empty "target" is present.
        If Me.Page.Request("target") <> "" Then
            TransactionIsSuccessful = False
            ' Inside a popup, the window is closed on the client and the redirect below is
            ' skipped.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ClosePopup", "closePopupPage();", True)
        End If
            
        Catch ex As Exception
            ' On error the page stays in place with the message shown, and no redirect happens.
            TransactionIsSuccessful = False
            ' Report the error message to the end user
            Me.Page.ErrorOnPage = True
        
            Utils.MiscUtils.RegisterJScriptAlert(Me, "BUTTON_CLICK_MESSAGE", ex.Message)
        Finally
            
        End Try
        

        If TransactionIsSuccessful Then

            ' Control values are saved to session before going back to the previous page.
            Me.Page.ShouldSaveControlsToSession = True
            Me.Page.RedirectBack()

        End If
    End Sub

        Protected Overridable Sub Image_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Setup the event handler.
        
    End Sub
        
        Protected Overridable Sub Title_TextChanged(ByVal sender As Object, ByVal args As EventArgs)
        ' Setup the event handler.
        
    End Sub
        

#End Region

#Region "Public Properties"

    Public Overridable Property PreviousUIData() As System.Collections.Hashtable
        Get
            Return _PreviousUIData
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _PreviousUIData = value
        End Set
    End Property


    Public Property RecordUniqueId() As String
        Get
            ' The key lives in ViewState so that it survives postbacks of this page.
            Return CType(Me.ViewState("BasePositionsRecordControl_Rec"), String)
        End Get
        Set(ByVal value As String)
            Me.ViewState("BasePositionsRecordControl_Rec") = value
        End Set
    End Property

    Public Property DataSource() As PositionsRecord
        Get
            Return CType(Me._DataSource, PositionsRecord)
        End Get
        Set (value As PositionsRecord)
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

    
  
        Public Property TotalPages() As Integer
            Get
                Return _TotalPages
            End Get
            Set(value As Integer)
                _TotalPages = Value
            End Set
        End Property

        Public Property PageIndex() As Integer
            Get
                Return _PageIndex
            End Get
            Set(value As Integer)
                _PageIndex = value
            End Set
        End Property

        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(value As Integer)
                _PageSize = value
            End Set
        End Property

        Public Property TotalRecords() As Integer
            Get
                Return _TotalRecords
            End Get
            Set(value As Integer)
                ' TotalPages changes only when PageSize is already positive. For example, 45
                ' records at 10 per page give 5 pages. Set PageSize before TotalRecords.
                If PageSize > 0 Then
                    TotalPages = CInt(Math.Ceiling(value / PageSize))
                End If
                _TotalRecords = value
            End Set
        End Property

        Public Property DisplayLastPage() As Boolean
            Get
                Return _DisplayLastPage
            End Get
            Set(value As Boolean)
                _DisplayLastPage = value
            End Set
        End Property

    Public ReadOnly Property CancelButton() As System.Web.UI.WebControls.ImageButton
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "CancelButton"), System.Web.UI.WebControls.ImageButton)
        End Get
    End Property
    
    Public ReadOnly Property Image() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Image"), System.Web.UI.WebControls.TextBox)
        End Get
    End Property

    Public ReadOnly Property ImageLabel() As System.Web.UI.WebControls.Literal
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "ImageLabel"), System.Web.UI.WebControls.Literal)
        End Get
    End Property
    
    Public ReadOnly Property Title() As System.Web.UI.WebControls.TextBox
        Get
            Return CType(BaseClasses.Utils.MiscUtils.FindControlRecursively(Me, "Title"), System.Web.UI.WebControls.TextBox)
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
    

#End Region

#Region "Implementation of Abstract Methods that use Control Parameters"

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Return Page.EvaluateExpressions(url, arg, bEncrypt, Me)
        End Function

        Public Overrides Function ModifyRedirectUrl(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Return EvaluateExpressions(url, arg, bEncrypt, includeSession)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean) As String
            Dim rec As PositionsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            ' The GetRecord shown here returns a new empty record rather than Nothing. rec is
            ' Nothing only when GetRecord threw, and that matters only if the URL contains a {...}
            ' expression.
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            Return EvaluateExpressions(url, arg, rec, bEncrypt)
        End Function

        Public Overrides Function EvaluateExpressions(url As String, arg As String, ByVal bEncrypt As Boolean, includeSession As Boolean) As String
            Dim rec As PositionsRecord = Nothing
            Try
                rec = Me.GetRecord()
            Catch
            End Try
            If rec Is Nothing AndAlso url.IndexOf("{") >= 0 Then
                ' Localization.
                Throw New Exception(Page.GetResourceValue("Err:RecDataSrcNotInitialized", "JobApplicationSystem"))
            End If
            ' When includeSession is False it is passed on explicitly. When it is True the
            ' overload without it is used.
            If includeSession Then
                Return EvaluateExpressions(url, arg, rec, bEncrypt)
            Else
                Return EvaluateExpressions(url, arg, rec, bEncrypt, includeSession)
            End If
       End Function

       ''' <summary>
       ''' Callers always get a record: the bound one, the one of a kept RecordUniqueId, or a new
       ''' empty PositionsRecord when neither is there.
       ''' </summary>
       Public Overridable Function GetRecord() As PositionsRecord
            If Me.DataSource IsNot Nothing Then
                Return Me.DataSource
            End If
            If Not Me.RecordUniqueId Is Nothing AndAlso Me.RecordUniqueId.Trim <> "" Then
                Return BasePositionsTable.GetRecord(Me.RecordUniqueId, True)
            End If
            
                    
            Return New PositionsRecord()
                    
        End Function

    Public Shadows ReadOnly Property Page() As BaseApplicationPage
        Get
            ' The cast throws InvalidCastException when this control is placed on a page that does
            ' not derive from BaseApplicationPage.
            Return CType(MyBase.Page, BaseApplicationPage)
        End Get
    End Property
#End Region


#End Region


End Class

End Namespace
