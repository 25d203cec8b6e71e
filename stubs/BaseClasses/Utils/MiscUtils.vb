' Stand-in for the runtime library BaseClasses, which is not to be had: control lookup, the selection of
' list controls, client scripts and other page helpers.
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace BaseClasses.Utils
    Public Class MiscUtils

        Private Const PleaseSelectValue As String = "--PLEASE_SELECT--"
        Private Const AnyValue As String = "--ANY--"

#Region "Control lookup"

        ''' <summary>The first control with this ID under parent, depth first; Nothing when there is none.</summary>
        Public Shared Function FindControlRecursively(ByVal parent As Control, ByVal id As String) As Control
            If parent Is Nothing OrElse id Is Nothing OrElse Not parent.HasControls() Then Return Nothing
            For Each child As Control In parent.Controls
                ' Reading Controls builds a repeater's items from view state, which Mono's Repeater.Items does not do.
                If String.Equals(child.ID, id, StringComparison.OrdinalIgnoreCase) AndAlso child.Controls IsNot Nothing Then Return child
                Dim found As Control = FindControlRecursively(child, id)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>Every control with this ID under parent, depth first.</summary>
        Public Shared Function FindControlsRecursively(ByVal parent As Control, ByVal id As String) As Control()
            Dim found As New List(Of Control)
            AddControlsRecursively(parent, id, found)
            Return found.ToArray()
        End Function

        Private Shared Sub AddControlsRecursively(ByVal parent As Control, ByVal id As String, ByVal found As List(Of Control))
            If parent Is Nothing OrElse Not parent.HasControls() Then Return
            For Each child As Control In parent.Controls
                If String.Equals(child.ID, id, StringComparison.OrdinalIgnoreCase) Then found.Add(child)
                AddControlsRecursively(child, id, found)
            Next
        End Sub

        ''' <summary>The nearest control above ctrl with this ID; Nothing when there is none.</summary>
        Public Shared Function GetParentControlObject(ByVal ctrl As Control, ByVal id As String) As Control
            Dim parent As Control = If(ctrl Is Nothing, Nothing, ctrl.Parent)
            While parent IsNot Nothing
                If String.Equals(parent.ID, id, StringComparison.OrdinalIgnoreCase) Then Return parent
                parent = parent.Parent
            End While
            Return Nothing
        End Function

#End Region

#Region "Selection of list controls and text boxes"

        ''' <summary>
        ''' True when the value (a string, a text box's text or a list's selected value) is a real
        ''' choice: not empty and not the "please select" or "any" item.
        ''' </summary>
        Public Shared Function IsValueSelected(ByVal value As Object) As Boolean
            Dim text As String
            If TypeOf value Is ListControl Then
                Dim item As ListItem = DirectCast(value, ListControl).SelectedItem
                If item Is Nothing Then Return False
                text = item.Value
            ElseIf TypeOf value Is ITextControl Then
                text = DirectCast(value, ITextControl).Text
            Else
                text = CStr(value)
            End If
            Return text IsNot Nothing AndAlso text.Trim() <> "" AndAlso text <> PleaseSelectValue AndAlso text <> AnyValue
        End Function

        ''' <summary>
        ''' The value of a list's selected item or a text box's text; defaultValue when the list has
        ''' no selected item or the text box is empty.
        ''' </summary>
        Public Shared Function GetSelectedValue(ByVal ctrl As Control, ByVal defaultValue As String) As String
            If TypeOf ctrl Is ListControl Then
                Dim item As ListItem = DirectCast(ctrl, ListControl).SelectedItem
                If item IsNot Nothing Then Return item.Value
            ElseIf TypeOf ctrl Is ITextControl Then
                Dim text As String = DirectCast(ctrl, ITextControl).Text
                If text IsNot Nothing AndAlso text.Trim() <> "" Then Return text
            End If
            Return defaultValue
        End Function

        ''' <summary>The values of the list's selected items added to values (a new list when Nothing).</summary>
        Public Shared Function GetSelectedValueList(ByVal list As ListControl, ByVal values As ArrayList) As ArrayList
            If values Is Nothing Then values = New ArrayList()
            For Each item As ListItem In list.Items
                If item.Selected AndAlso Not values.Contains(item.Value) Then values.Add(item.Value)
            Next
            Return values
        End Function

        ''' <summary>
        ''' The value the request posted for the list (its selected value when the request holds none);
        ''' Nothing for the "please select" and "any" items.
        ''' </summary>
        Public Shared Function GetValueSelectedPageRequest(ByVal list As ListControl) As String
            Dim value As String = Nothing
            If HttpContext.Current IsNot Nothing Then value = HttpContext.Current.Request.Form(list.UniqueID)
            If value Is Nothing Then value = list.SelectedValue
            If value = PleaseSelectValue OrElse value = AnyValue Then Return Nothing
            Return value
        End Function

        ''' <summary>Selects the item with this value. False when the list has none.</summary>
        Public Shared Function SetSelectedValue(ByVal list As ListControl, ByVal value As String) As Boolean
            Dim item As ListItem = list.Items.FindByValue(value)
            If item Is Nothing Then Return False
            list.ClearSelection()
            item.Selected = True
            Return True
        End Function

        ''' <summary>Selects the item with this text. False when the list has none.</summary>
        Public Shared Function SetSelectedDisplayText(ByVal list As ListControl, ByVal text As String) As Boolean
            Dim item As ListItem = list.Items.FindByText(text)
            If item Is Nothing Then Return False
            list.ClearSelection()
            item.Selected = True
            Return True
        End Function

        ''' <summary>Selects the item with the value of newItem, adding newItem when the list has no such item.</summary>
        Public Shared Sub ResetSelectedItem(ByVal list As ListControl, ByVal newItem As ListItem)
            Dim item As ListItem = list.Items.FindByValue(newItem.Value)
            If item Is Nothing Then
                item = newItem
                list.Items.Add(item)
            End If
            list.ClearSelection()
            item.Selected = True
        End Sub

        ''' <summary>Adds the states of the USA (name shown, two-letter code as value).</summary>
        Public Shared Sub PopulateStates(ByVal list As ListControl)
            Dim states As String() = { _
                "AL", "Alabama", "AK", "Alaska", "AZ", "Arizona", "AR", "Arkansas", "CA", "California", _
                "CO", "Colorado", "CT", "Connecticut", "DE", "Delaware", "DC", "District of Columbia", _
                "FL", "Florida", "GA", "Georgia", "HI", "Hawaii", "ID", "Idaho", "IL", "Illinois", _
                "IN", "Indiana", "IA", "Iowa", "KS", "Kansas", "KY", "Kentucky", "LA", "Louisiana", _
                "ME", "Maine", "MD", "Maryland", "MA", "Massachusetts", "MI", "Michigan", "MN", "Minnesota", _
                "MS", "Mississippi", "MO", "Missouri", "MT", "Montana", "NE", "Nebraska", "NV", "Nevada", _
                "NH", "New Hampshire", "NJ", "New Jersey", "NM", "New Mexico", "NY", "New York", _
                "NC", "North Carolina", "ND", "North Dakota", "OH", "Ohio", "OK", "Oklahoma", "OR", "Oregon", _
                "PA", "Pennsylvania", "RI", "Rhode Island", "SC", "South Carolina", "SD", "South Dakota", _
                "TN", "Tennessee", "TX", "Texas", "UT", "Utah", "VT", "Vermont", "VA", "Virginia", _
                "WA", "Washington", "WV", "West Virginia", "WI", "Wisconsin", "WY", "Wyoming"}
            For i As Integer = 0 To states.Length - 1 Step 2
                list.Items.Add(New ListItem(states(i + 1), states(i)))
            Next
        End Sub

#End Region

#Region "Client scripts"

        ''' <summary>Registers a startup script on the control's page that shows the message in an alert box.</summary>
        Public Shared Sub RegisterJScriptAlert(ByVal ctrl As Control, ByVal key As String, ByVal message As String)
            RegisterStartupScript(ctrl, key, "alert(" & HttpUtility.JavaScriptStringEncode(If(message, ""), True) & ");")
        End Sub

        ''' <summary>
        ''' Registers the script of a page opened from another page's list (the "add" button beside it):
        ''' the new record (value id, text displayText) is added to and selected in the opener's list
        ''' whose client ID is target, and the window closes. Without an id the window just closes.
        ''' </summary>
        Public Shared Sub RegisterAddButtonScript(ByVal page As Control, ByVal target As String, ByVal id As String, ByVal displayText As String)
            Dim script As New Text.StringBuilder()
            script.Append("(function(){var w=window.opener||(window.parent!==window?window.parent:null);")
            If id IsNot Nothing Then
                script.Append("if(w&&!w.closed){var l=w.document.getElementById(" & HttpUtility.JavaScriptStringEncode(target, True) & ");")
                script.Append("if(l&&l.options){var v=" & HttpUtility.JavaScriptStringEncode(id, True) & ",f=null;")
                script.Append("for(var i=0;i<l.options.length;i++){if(l.options[i].value===v){f=l.options[i];}}")
                script.Append("if(!f){f=new Option(" & HttpUtility.JavaScriptStringEncode(If(displayText, id), True) & ",v);l.options[l.options.length]=f;}")
                script.Append("l.value=v;if(l.onchange){l.onchange();}}}")
            End If
            script.Append("if(window.opener){window.close();}else if(w&&w.closePopupPage){w.closePopupPage();}})();")
            RegisterStartupScript(page, "AddButtonScript", script.ToString())
        End Sub

        Private Shared Sub RegisterStartupScript(ByVal ctrl As Control, ByVal key As String, ByVal script As String)
            Dim page As Page = If(TypeOf ctrl Is Page, DirectCast(ctrl, Page), ctrl.Page)
            If ScriptManager.GetCurrent(page) IsNot Nothing Then
                ScriptManager.RegisterStartupScript(ctrl, ctrl.GetType(), key, script, True)
            Else
                page.ClientScript.RegisterStartupScript(ctrl.GetType(), key, script, True)
            End If
        End Sub

#End Region

#Region "Data"

        ''' <summary>
        ''' The display text of one column of one record: the table is the table class that tableName names
        ''' (assembly-qualified, as the controls' hover previews give it; its shared Instance), the record
        ''' the one with key recordID.
        ''' </summary>
        Public Shared Function GetFieldData(ByVal tableName As String, ByVal recordID As String, ByVal columnName As String) As String
            Dim t As Type = Type.GetType(tableName, True)
            Dim table As BaseClasses.Data.PrimaryKeyTable = CType(t.GetField("Instance", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).GetValue(Nothing), BaseClasses.Data.PrimaryKeyTable)
            Dim record As BaseClasses.Data.PrimaryKeyRecord = table.GetRecordData(recordID, False)
            If record Is Nothing Then Return ""
            Dim column As BaseClasses.Data.BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(columnName)
            If column Is Nothing Then Return ""
            Return record.Format(column)
        End Function

        ''' <summary>The columns of the table that the formula names (by code name or column name).</summary>
        Public Shared Function GetFormulaFieldList(ByVal formula As String, ByVal table As BaseClasses.Data.TableDefinition) As BaseClasses.Data.BaseColumn()
            Dim found As New List(Of BaseClasses.Data.BaseColumn)
            If String.IsNullOrEmpty(formula) OrElse table Is Nothing Then Return found.ToArray()
            For Each column As BaseClasses.Data.BaseColumn In table.Columns
                For Each name As String In New String() {column.CodeName, column.Name}
                    If Not String.IsNullOrEmpty(name) AndAlso Regex.IsMatch(formula, "(?<!\w)" & Regex.Escape(name) & "(?!\w)", RegexOptions.IgnoreCase) Then
                        found.Add(column)
                        Exit For
                    End If
                Next
            Next
            Return found.ToArray()
        End Function

        ''' <summary>The bytes of an uploaded file.</summary>
        Public Shared Function GetFileContent(ByVal file As HttpPostedFile) As Byte()
            If file Is Nothing Then Return Nothing
            Dim content(file.ContentLength - 1) As Byte
            file.InputStream.Position = 0
            Dim read As Integer = 0
            While read < content.Length
                Dim n As Integer = file.InputStream.Read(content, read, content.Length - read)
                If n <= 0 Then Exit While
                read += n
            End While
            Return content
        End Function

        ''' <summary>True for Nothing and database nulls.</summary>
        Public Shared Function IsNull(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

        ''' <summary>The rows of a grid with this many columns that shows the items of one page.</summary>
        Public Shared Function CalculateRows(ByVal itemCount As Integer, ByVal columns As Integer, ByVal pageSize As Integer) As Integer
            If columns <= 0 Then Return 0
            Dim items As Integer = Math.Min(itemCount, pageSize)
            Return CInt(Math.Ceiling(items / columns))
        End Function

#End Region

    End Class
End Namespace
