Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
' The page tests share one site and one database: test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the running site as a browser would: GET a page, fill its fields, post its form back with
''' the pressed button, follow redirects and keep cookies. The site is started once for the test run
''' (./start.sh on a free port, on a database of its own) and stopped when the run ends.
''' </summary>
Public Class SiteSession

    Private Shared ReadOnly _site As New Lazy(Of String)(AddressOf StartSite, True)
    Private Shared _server As Process
    Private Shared _data As String
    Private Shared _run As String

    Private ReadOnly _cookies As New CookieContainer()
    Private _html As String = ""
    Private _url As Uri

    ''' <summary>The site's address ("http://127.0.0.1:port/"); starts the site on first use.</summary>
    Public Shared ReadOnly Property BaseUrl As String
        Get
            Return _site.Value
        End Get
    End Property

    ''' <summary>The site's App_Data folder (this test run's own).</summary>
    Public Shared ReadOnly Property DataFolder As String
        Get
            Return If(BaseUrl Is Nothing, Nothing, _data)
        End Get
    End Property

    ''' <summary>Drops the session cookie and keeps the others, as a browser opened anew does.</summary>
    Public Sub NewBrowserSession()
        For Each c As Cookie In _cookies.GetCookies(New Uri(BaseUrl))
            If c.Name = "ASP.NET_SessionId" Then c.Expired = True
        Next
    End Sub

    ''' <summary>A new session signed in as admin/admin.</summary>
    Public Shared Function SignedIn() As SiteSession
        Dim s As New SiteSession()
        s.Open("Security/SignInMobile.aspx")
        s.SetField("UserName", "admin")
        s.SetField("Password", "admin")
        s.Click("OKButton")
        If s.Url.Contains("SignInMobile") Then
            Throw New InvalidOperationException("Signing in as admin failed; the site answered " & s.Url & vbLf & s.Html)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Text of the labels (spans) whose ID ends with "_" & id (and a row number), or of the cells of class id
    ''' (the desktop pages' literals), in page order, without the word breaks (<wbr/>) the pages put into
    ''' long words.
    ''' </summary>
    Public Shared Function Cells(html As String, id As String) As List(Of String)
        Dim result As New List(Of String)
        For Each m As Match In Regex.Matches(html, "<span id=""[^""]*_" & id & "(?:_\d+)?""[^>]*>(.*?)</span>|<td class=""" & id & """>(.*?)</td>", RegexOptions.Singleline)
            result.Add(WebUtility.HtmlDecode(Regex.Replace(m.Groups(1).Value & m.Groups(2).Value, "<[^>]+>", "")).Trim())
        Next
        Return result
    End Function

    ''' <summary>The name of the button (EditRowButton, DeleteRowButton1, ...) in the table row whose cell of class cell holds text.</summary>
    Public Shared Function RowButton(html As String, button As String, cell As String, text As String) As String
        Dim m As Match = Regex.Match(html, "name=""([^""]*\$" & button & ")""(?:(?!</tr>).)*?<td class=""" & cell & """>" & Regex.Escape(text) & "</td>", RegexOptions.Singleline)
        If Not m.Success Then Throw New ArgumentException(text & " has no " & button)
        Return m.Groups(1).Value
    End Function

    Public ReadOnly Property Html As String
        Get
            Return _html
        End Get
    End Property

    ''' <summary>The body and Content-Type of the last response as sent (an image, a file).</summary>
    Public ReadOnly Property Bytes As Byte()
    Public ReadOnly Property ContentType As String

    ''' <summary>The site's database file (in the data folder of its own); starts the site on first use.</summary>
    Public Shared ReadOnly Property DatabaseFile As String
        Get
            Return Path.Combine(DataFolder, "JobApplication.db")
        End Get
    End Property

    Public ReadOnly Property Url As String
        Get
            Return If(_url Is Nothing, "", _url.ToString())
        End Get
    End Property

    ''' <summary>
    ''' GETs a path relative to the site root ("Departments/Show-Departments-Table-Mobile.aspx"), or an
    ''' absolute or relative href of the last page; follows redirects and returns the HTML.
    ''' </summary>
    Public Function Open(path As String) As String
        Return Send(Resolve(System.Net.WebUtility.HtmlDecode(path)), Nothing)
    End Function

    ''' <summary>
    ''' Sets the form field whose name is id or ends with "$" &amp; id (text box, text area, select value,
    ''' check box: "on" or "", radio buttons: the value of the one to check).
    ''' </summary>
    Public Sub SetField(id As String, value As String)
        Dim form As FormState = ReadForm()
        Dim field As FormField = form.Find(id)
        If field Is Nothing Then Throw New ArgumentException("No form field " & id & " on " & Url)
        If field.IsRadio Then
            For Each f As FormField In form.Fields
                If f.Name = field.Name Then f.Value = If(f.CheckedValue = value, value, Nothing)
            Next
        ElseIf field.IsCheck Then
            field.Value = If(String.IsNullOrEmpty(value), Nothing, field.CheckedValue)
        Else
            field.Value = value
        End If
    End Sub

    ''' <summary>
    ''' Posts the form back as the control whose name or ID ends with id was pressed (submit button, image
    ''' button, or link button through __EVENTTARGET); follows redirects and returns the HTML. With fileField,
    ''' posts multipart form data, fileText as the file chosen in the file input whose name ends with fileField.
    ''' </summary>
    Public Function Click(id As String, Optional fileField As String = Nothing, Optional fileText As String = Nothing) As String
        Dim form As FormState = ReadForm()
        Dim values As New List(Of KeyValuePair(Of String, String))
        Dim target As String = Nothing
        Dim argument As String = ""

        Dim button As Match = FindButton(form.Html, id)
        If button Is Nothing Then
            Dim link As Match = FindPostBackLink(form.Html, id)
            If link IsNot Nothing Then
                target = link.Groups("target").Value
                argument = link.Groups("arg").Value
            ElseIf form.Find(id) IsNot Nothing Then
                target = form.Find(id).Name
            Else
                Throw New ArgumentException("No button or link " & id & " on " & Url)
            End If
        End If

        For Each f As FormField In form.Fields
            If f.Value Is Nothing Then Continue For
            If target IsNot Nothing AndAlso f.Name = "__EVENTTARGET" Then Continue For
            If target IsNot Nothing AndAlso f.Name = "__EVENTARGUMENT" Then Continue For
            values.Add(New KeyValuePair(Of String, String)(f.Name, f.Value))
        Next
        If target IsNot Nothing Then
            values.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", target))
            values.Add(New KeyValuePair(Of String, String)("__EVENTARGUMENT", argument))
        Else
            Dim attrs As Dictionary(Of String, String) = Attributes(button.Value)
            Dim name As String = attrs("name")
            If Attr(attrs, "type").ToLowerInvariant() = "image" Then
                values.Add(New KeyValuePair(Of String, String)(name & ".x", "1"))
                values.Add(New KeyValuePair(Of String, String)(name & ".y", "1"))
            Else
                values.Add(New KeyValuePair(Of String, String)(name, Attr(attrs, "value")))
            End If
        End If

        If fileField IsNot Nothing Then
            Dim boundary As String = "SiteSession" & Guid.NewGuid().ToString("N")
            Dim parts As New StringBuilder()
            For Each kv As KeyValuePair(Of String, String) In values
                parts.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
            Next
            Dim input As String = Regex.Match(form.Html, "name=""([^""]*\$" & fileField & ")""").Groups(1).Value
            parts.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & input & """; filename=""upload""" & vbCrLf & vbCrLf)
            parts.Append(fileText & vbCrLf & "--" & boundary & "--" & vbCrLf)
            Return Send(Resolve(If(form.Action, "")), parts.ToString(), "multipart/form-data; boundary=" & boundary)
        End If
        Dim body As New StringBuilder()
        For Each kv As KeyValuePair(Of String, String) In values
            If body.Length > 0 Then body.Append("&"c)
            body.Append(System.Net.WebUtility.UrlEncode(kv.Key)).Append("="c).Append(System.Net.WebUtility.UrlEncode(kv.Value))
        Next
        Return Send(Resolve(If(form.Action, "")), body.ToString())
    End Function

    ''' <summary>Clicks id and opens the page of the pop-up that its answer starts (initializePopupPage2); returns its HTML.</summary>
    Public Function ClickPopup(id As String) As String
        Dim popup As Match = Regex.Match(Click(id), "initializePopupPage2\([^,]*, '([^']*)'")
        If Not popup.Success Then Throw New InvalidOperationException(id & " opened no pop-up on " & Url)
        Return Open(Regex.Unescape(popup.Groups(1).Value))
    End Function

    ''' <summary>GETs path in a pop-up window of the page (same session), which stays the page the next Click posts; returns the pop-up's HTML.</summary>
    Public Function OpenPopup(path As String) As String
        Dim page As String = _html, pageUrl As Uri = _url
        Dim popup As String = Open(path)
        _html = page
        _url = pageUrl
        _form = Nothing
        Return popup
    End Function

    ''' <summary>
    ''' Calls a page method (path as Open takes it: "Departments/Group-By-Departments-Table.aspx/GetImage") with its
    ''' arguments as JSON, as the page's script posts them; returns the JSON answer.
    ''' </summary>
    Public Function CallPageMethod(path As String, json As String) As String
        Return Send(Resolve(path), json, "application/json; charset=utf-8")
    End Function

    ''' <summary>
    ''' Ticks or unticks, in the many-to-many table tableControl (e.g. "PositionsTableControl") shown with all its
    ''' rows, the row whose cell of class cell holds text, as its check box's script (AddRemoveValuesForMTM)
    ''' does, and saves with saveButton; returns the HTML.
    ''' </summary>
    Public Function TickRow(tableControl As String, cell As String, text As String, tick As Boolean, saveButton As String) As String
        Return TickRows(tableControl, cell, {text}, tick, saveButton)
    End Function

    ''' <summary>As TickRow, for the rows of each of texts, in this order, saved at once.</summary>
    Public Function TickRows(tableControl As String, cell As String, texts As String(), tick As Boolean, saveButton As String) As String
        SetField("ShowSelectedFilter", "--ANY--")
        Dim html As String = Click("ShowSelectedFilter")
        Dim items As New List(Of String)
        For Each text As String In texts
            Dim m As Match = Regex.Match(html, "name=""([^""]*SelectRow1)""[^>]*AddRemoveValuesForMTM\([^)]*, &#39;([^&]*(?:&(?!#39;)[^&]*)*)&#39;\);""(?:(?!</tr>).)*?<td class=""" & cell & """>" & Regex.Escape(text) & "</td>", RegexOptions.Singleline)
            If Not m.Success Then Throw New ArgumentException(text & " has no check box on " & Url)
            Dim key As String = """" & WebUtility.HtmlDecode(m.Groups(2).Value).Replace("""", "\""") & """"
            SetField(m.Groups(1).Value, If(tick, "on", ""))
            items.Add("{""Text"":" & key & ",""Value"":" & key & ",""Selected"":true}")
        Next
        SetField(If(tick, "_AddValues", "_RemoveValues") & tableControl, "{""Items"":[" & String.Join(",", items) & "]}")
        Return Click(saveButton)
    End Function

#Region "HTTP"

    Private Function Resolve(path As String) As Uri
        If path.StartsWith("http://") OrElse path.StartsWith("https://") Then Return New Uri(path)
        Dim root As New Uri(BaseUrl)
        If path.StartsWith("/") Then Return New Uri(root, path)
        Dim beforeQuery As String = path.Split("?"c)(0)
        If _url IsNot Nothing AndAlso (path = "" OrElse path.StartsWith(".") OrElse path.StartsWith("?") OrElse Not beforeQuery.Contains("/")) Then
            Return New Uri(_url, path)
        End If
        Return New Uri(root, path)
    End Function

    Private Function Send(address As Uri, postBody As String, Optional contentType As String = "application/x-www-form-urlencoded") As String
        For hop As Integer = 0 To 20
            Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
            request.CookieContainer = _cookies
            request.AllowAutoRedirect = False
            request.Timeout = 300000
            request.ReadWriteTimeout = 300000
            request.UserAgent = "Mozilla/5.0 (Linux; Android 10; Mobile) SiteSession"
            If postBody IsNot Nothing Then
                request.Method = "POST"
                request.ContentType = contentType
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(postBody)
                request.ContentLength = bytes.Length
                Using stream As Stream = request.GetRequestStream()
                    stream.Write(bytes, 0, bytes.Length)
                End Using
            End If

            Dim response As HttpWebResponse
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                response = CType(ex.Response, HttpWebResponse)
            End Try

            Using response
                Dim location As String = response.Headers("Location")
                Dim status As Integer = CInt(response.StatusCode)
                If status >= 300 AndAlso status < 400 AndAlso Not String.IsNullOrEmpty(location) Then
                    address = New Uri(address, location)
                    postBody = Nothing
                    Continue For
                End If
                Using body As New MemoryStream()
                    response.GetResponseStream().CopyTo(body)
                    _Bytes = body.ToArray()
                End Using
                _ContentType = response.ContentType
                _html = New StreamReader(New MemoryStream(_Bytes), Encoding.UTF8).ReadToEnd()
                _url = address
                _form = Nothing
                If status >= 400 Then
                    ' An error page fails the test with the server's own words. (WebUtility: under Mono, System.Web's HttpUtility
                    ' swaps the web configuration in for this process's own, and the business tests lose their connection.)
                    Dim text As String = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(_html, "<(script|style)\b.*?</\1>", "", RegexOptions.Singleline), "<[^>]*>", " "))
                    text = Regex.Replace(text, "\s+", " ").Trim()
                    Throw New InvalidOperationException(status & " from " & Url & ": " & text.Substring(0, Math.Min(text.Length, 1500)))
                End If
                Return _html
            End Using
        Next
        Throw New InvalidOperationException("Too many redirects from " & address.ToString())
    End Function

#End Region

#Region "Form"

    Private _form As FormState

    Private Class FormField
        Public Name As String
        Public Value As String
        Public IsCheck As Boolean
        Public IsRadio As Boolean
        Public CheckedValue As String
    End Class

    Private Class FormState
        Public Html As String
        Public Action As String
        Public ReadOnly Fields As New List(Of FormField)

        Public Function Find(id As String) As FormField
            For Each f As FormField In Fields
                If f.Name = id Then Return f
            Next
            For Each f As FormField In Fields
                If f.Name.EndsWith("$" & id) Then Return f
            Next
            Return Nothing
        End Function
    End Class

    Private Function ReadForm() As FormState
        If _form IsNot Nothing Then Return _form
        Dim form As New FormState()
        Dim m As Match = Regex.Match(_html, "<form\b(?<attrs>[^>]*)>(?<body>.*?)</form>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New InvalidOperationException("No form on " & Url & vbLf & _html)
        form.Html = m.Groups("body").Value
        form.Action = System.Net.WebUtility.HtmlDecode(Attr(Attributes("<form " & m.Groups("attrs").Value & ">"), "action"))

        ' A quoted attribute value may hold '>' (the pages' hidden fields hold XML keys).
        Dim tags As String = "<input\b(?:[^>""]|""[^""]*"")*>|<textarea\b[^>]*>(?<text>.*?)</textarea>|<select\b[^>]*>(?<options>.*?)</select>"
        For Each t As Match In Regex.Matches(form.Html, tags, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim attrs As Dictionary(Of String, String) = Attributes(t.Value)
            Dim name As String = Attr(attrs, "name")
            If name = "" OrElse attrs.ContainsKey("disabled") Then Continue For
            Dim field As New FormField With {.Name = name}
            If t.Value.StartsWith("<textarea", StringComparison.OrdinalIgnoreCase) Then
                field.Value = System.Net.WebUtility.HtmlDecode(Regex.Replace(t.Groups("text").Value, "^\r?\n", "")) ' as a browser, without the line break that opens the box
            ElseIf t.Value.StartsWith("<select", StringComparison.OrdinalIgnoreCase) Then
                field.Value = Nothing
                For Each o As Match In Regex.Matches(t.Groups("options").Value, "<option\b(?<attrs>[^>]*)>(?<text>[^<]*)", RegexOptions.IgnoreCase)
                    Dim oa As Dictionary(Of String, String) = Attributes("<option " & o.Groups("attrs").Value & ">")
                    Dim v As String = If(oa.ContainsKey("value"), oa("value"), System.Net.WebUtility.HtmlDecode(o.Groups("text").Value.Trim()))
                    If field.Value Is Nothing OrElse oa.ContainsKey("selected") Then field.Value = v
                    If oa.ContainsKey("selected") Then Exit For
                Next
            Else
                Select Case Attr(attrs, "type").ToLowerInvariant()
                    Case "submit", "image", "button", "reset", "file"
                        Continue For
                    Case "checkbox", "radio"
                        field.IsCheck = True
                        field.IsRadio = Attr(attrs, "type").ToLowerInvariant() = "radio"
                        field.CheckedValue = If(attrs.ContainsKey("value"), attrs("value"), "on")
                        field.Value = If(attrs.ContainsKey("checked"), field.CheckedValue, Nothing)
                    Case Else
                        field.Value = Attr(attrs, "value")
                End Select
            End If
            form.Fields.Add(field)
        Next
        _form = form
        Return form
    End Function

    ''' <summary>A submit or image input whose name is id, ends with "$" &amp; id, or is a theme button's.</summary>
    Private Shared Function FindButton(html As String, id As String) As Match
        Dim buttons As New List(Of Match)
        For Each t As Match In Regex.Matches(html, "<input\b(?:[^>""]|""[^""]*"")*>", RegexOptions.IgnoreCase)
            Dim type As String = Attr(Attributes(t.Value), "type").ToLowerInvariant()
            If type = "submit" OrElse type = "image" OrElse type = "button" Then buttons.Add(t)
        Next
        For Each suffix As Func(Of String, Boolean) In Matchers(id)
            For Each b As Match In buttons
                If suffix(Attr(Attributes(b.Value), "name")) Then Return b
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>A link that posts back (link button) with a target matching id.</summary>
    Private Shared Function FindPostBackLink(html As String, id As String) As Match
        Dim links As New List(Of Match)
        Dim decoded As String = System.Net.WebUtility.HtmlDecode(html)
        Dim pattern As String = "__doPostBack\(\s*['""](?<target>[^'""]+)['""]\s*,\s*['""](?<arg>[^'""]*)['""]|WebForm_(PostBackOptions|DoPostback)\(\s*['""](?<target>[^'""]+)['""]\s*,\s*['""](?<arg>[^'""]*)['""]"
        For Each m As Match In Regex.Matches(decoded, pattern)
            links.Add(m)
        Next
        For Each suffix As Func(Of String, Boolean) In Matchers(id)
            For Each l As Match In links
                If suffix(l.Groups("target").Value) Then Return l
            Next
        Next
        Return Nothing
    End Function

    Private Shared Function Matchers(id As String) As Func(Of String, Boolean)()
        Return New Func(Of String, Boolean)() {
            Function(n) n = id,
            Function(n) n.EndsWith("$" & id),
            Function(n) n.EndsWith("$" & id & "$_Button"),
            Function(n) n.EndsWith(id)}
    End Function

    Private Shared Function Attributes(tag As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim inner As String = Regex.Replace(tag, "^<\w+|/?>$", "")
        For Each a As Match In Regex.Matches(inner, "(?<name>[\w:.-]+)(\s*=\s*(""(?<v>[^""]*)""|'(?<v>[^']*)'|(?<v>[^\s>]+)))?")
            Dim name As String = a.Groups("name").Value
            If Not result.ContainsKey(name) Then result(name) = System.Net.WebUtility.HtmlDecode(a.Groups("v").Value)
        Next
        Return result
    End Function

    Private Shared Function Attr(attrs As Dictionary(Of String, String), name As String) As String
        Dim value As String = Nothing
        Return If(attrs.TryGetValue(name, value), value, "")
    End Function

#End Region

#Region "The site"

    Private Shared Function StartSite() As String
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            If root Is Nothing Then Throw New InvalidOperationException("start.sh not found above " & AppDomain.CurrentDomain.BaseDirectory)
        End While

        Dim port As Integer = FreePort()
        _run = Path.Combine(root, ".run", port.ToString())
        _data = Path.Combine(Path.GetTempPath(), "jas-tests-" & port)
        If Directory.Exists(_data) Then Directory.Delete(_data, True)
        Directory.CreateDirectory(_data)

        Dim info As New ProcessStartInfo("/bin/bash", "start.sh")
        info.WorkingDirectory = root
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("PORT") = port.ToString()
        info.EnvironmentVariables("FCGI_PORT") = FreePort().ToString()
        info.EnvironmentVariables("DATA_DIR") = _data
        Dim built As String = Path.Combine(root, "JobApplicationSystemUI", "src", "bin", "Debug", "net48", "JobApplicationSystemUI.dll")
        If File.Exists(built) Then info.EnvironmentVariables("SKIP_BUILD") = "1"

        Dim output As New StringBuilder()
        _server = New Process() With {.StartInfo = info}
        AddHandler _server.OutputDataReceived, Sub(s, e) Append(output, e.Data)
        AddHandler _server.ErrorDataReceived, Sub(s, e) Append(output, e.Data)
        _server.Start()
        _server.BeginOutputReadLine()
        _server.BeginErrorReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) StopSite()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) StopSite()

        ' Ready once the site answers a page (the first answer compiles it, which takes a while).
        Dim url As String = "http://127.0.0.1:" & port & "/"
        Dim deadline As DateTime = DateTime.Now.AddMinutes(5)
        While DateTime.Now < deadline
            If _server.HasExited Then Throw New InvalidOperationException("start.sh stopped: " & output.ToString())
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(url & "Security/SignInMobile.aspx"), HttpWebRequest)
                request.Timeout = 300000
                request.AllowAutoRedirect = False
                Using response As WebResponse = request.GetResponse()
                End Using
                Return url
            Catch ex As WebException When ex.Response IsNot Nothing AndAlso CInt(CType(ex.Response, HttpWebResponse).StatusCode) <> 502
                Return url
            Catch ex As WebException
                Threading.Thread.Sleep(500)
            End Try
        End While
        StopSite()
        Throw New InvalidOperationException("The site did not start: " & output.ToString())
    End Function

    Private Shared Sub Append(output As StringBuilder, line As String)
        SyncLock output
            output.AppendLine(line)
        End SyncLock
    End Sub

    Private Shared Sub StopSite()
        Dim server As Process = _server
        _server = Nothing
        If server Is Nothing Then Return
        If Not server.HasExited Then
            ' SIGTERM, so that start.sh stops its nginx and fastcgi server.
            Using kill As Process = Process.Start("kill", "-TERM " & server.Id)
                kill.WaitForExit()
            End Using
            server.WaitForExit(10000)
        End If
        If Directory.Exists(_data) Then Directory.Delete(_data, True)
        ' The instance's folder holds links into the site: rm removes the links, not what they point to.
        Using rm As Process = Process.Start("rm", "-rf """ & _run & """")
            rm.WaitForExit()
        End Using
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

#End Region

End Class
