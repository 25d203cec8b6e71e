Imports System.Text.RegularExpressions
Imports Xunit

Public Class SignInTests

    ''' <summary>
    ''' Finds the first element whose id ends with id, whatever prefix the page's containers add,
    ''' and returns its text up to the next tag, trimmed, or Nothing when there is none; e.g.
    ''' id="x_LoginMessage"&gt;Wrong password&lt; gives "Wrong password".
    ''' </summary>
    Private Shared Function LabelText(html As String, id As String) As String
        Dim m As Match = Regex.Match(html, "id=""[^""]*" & id & """[^>]*>(?<text>[^<]*)<")
        Return If(m.Success, m.Groups("text").Value.Trim(), Nothing)
    End Function

    <Fact>
    Public Sub SignedOutUserSignsInLandsOnStartAndSignsOut()
        Dim s As New SiteSession()
        ' An empty path resolves to the site root; a signed-out visit is redirected to the sign-in
        ' page, and Send follows that redirect.
        s.Open("")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)

        s.SetField("UserName", "admin")
        s.SetField("Password", "admin")
        s.Click("OKButton")
        Assert.Contains("/StartMobile.aspx", s.Url)
        Assert.Equal("admin", LabelText(s.Html, "_UserStatusLbl"))

        ' _SignIn signs out here; reopening the start page afterwards must redirect again, so the
        ' session no longer counts as signed in.
        s.Click("_SignIn")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
        s.Open("Menu Panels/StartMobile.aspx")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrNoUserNameStaysOnSignInAndSaysWhy()
        ' The third name holds an apostrophe and an ampersand, so it checks that the typed name
        ' comes back escaped and unchanged.
        For Each attempt As String() In {New String() {"admin", "wrong"}, New String() {"", "admin"}, New String() {"O'Brien & Co", "wrong"}}
            Dim s As New SiteSession()
            s.Open("Security/SignInMobile.aspx")
            ' The greeting is kept so that the message after the post must differ from what the
            ' page first shows.
            Dim greeting As String = LabelText(s.Html, "LoginMessage")
            s.SetField("UserName", attempt(0))
            s.SetField("Password", attempt(1))
            s.Click("OKButton")
            Assert.Contains("Security/SignInMobile.aspx", s.Url)
            Dim message As String = LabelText(s.Html, "LoginMessage")
            Assert.False(String.IsNullOrEmpty(message))
            Assert.NotEqual(greeting, message)
            ' Takes the re-rendered UserName input and decodes its value attribute; e.g.
            ' "O&#39;Brien &amp; Co" must decode to "O'Brien & Co".
            Dim nameField As String = Regex.Match(s.Html, "<input[^>]*name=""[^""]*UserName""[^>]*>").Value
            Assert.Equal(attempt(0), System.Net.WebUtility.HtmlDecode(Regex.Match(nameField, "value=""([^""]*)""").Groups(1).Value))
        Next
    End Sub

    <Fact>
    Public Sub MenuOpensEachList()
        Dim s As SiteSession = SiteSession.SignedIn()
        Dim start As String = s.Open("Menu Panels/StartMobile.aspx")
        Assert.Contains("/StartMobile.aspx", s.Url)
        Dim links As MatchCollection = Regex.Matches(start, "href=""(?<href>[^""]*Show-(?<table>\w+)-Table-Mobile\.aspx)""")
        Assert.Equal(9, links.Count)
        For Each link As Match In links
            ' The start page is reopened before each link so that a relative href resolves against
            ' it.
            s.Open("Menu Panels/StartMobile.aspx")
            s.Open(link.Groups("href").Value)
            ' Each list sits in a folder named after its table, e.g. Departments gives
            ' /Departments/Show-Departments-Table-Mobile.aspx.
            Assert.EndsWith("/" & link.Groups("table").Value & "/Show-" & link.Groups("table").Value & "-Table-Mobile.aspx", s.Url)
            Assert.DoesNotContain("alert(", s.Html)
        Next
    End Sub

    ''' <summary>A new session signed in as rita with "Remember user name", "Remember password" and "Sign me in automatically".</summary>
    Private Shared Function SignedInAutomatically() As SiteSession
        Dim s As New SiteSession()
        s.Open("Security/SignInMobile.aspx")
        s.SetField("UserName", "rita")
        s.SetField("Password", "recruit")
        s.SetField("RememberUserName", "on")
        ' With no button of that name, Click posts the check box as the event target, so the page
        ' posts back before the next option is set.
        s.Click("RememberUserName")
        s.SetField("RememberPassword", "on")
        s.Click("RememberPassword")
        s.SetField("AutomaticallySignIn", "on")
        s.Click("OKButton")
        Assert.Equal("rita", LabelText(s.Html, "_UserStatusLbl"))
        Return s
    End Function

    <Fact>
    Public Sub AutomaticSignInHoldsInANewBrowserSession()
        Dim s As SiteSession = SignedInAutomatically()
        ' Only the session cookie is dropped, so staying signed in must come from the remaining
        ' cookies.
        s.NewBrowserSession()
        s.Open("Departments/Show-Departments-Table-Mobile.aspx")
        Assert.EndsWith("/Departments/Show-Departments-Table-Mobile.aspx", s.Url)
        Assert.Equal("rita", LabelText(s.Html, "_UserStatusLbl"))
    End Sub

    <Fact>
    Public Sub SignOutStaysSignedOutAndTurnsAutomaticSignInOff()
        ' The greeting comes from a separate fresh session, to compare with the sign-in page shown
        ' after signing out.
        Dim greeting As String = LabelText(New SiteSession().Open("Security/SignInMobile.aspx"), "LoginMessage")
        Dim s As SiteSession = SignedInAutomatically()
        s.Click("_SignIn")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
        Assert.Equal(greeting, LabelText(s.Html, "LoginMessage"))
        ' Dropping the session cookie now leads to the sign-in page, so signing out also ended
        ' automatic sign-in.
        s.NewBrowserSession()
        s.Open("Departments/Show-Departments-Table-Mobile.aspx")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
    End Sub

    <Fact>
    Public Sub ForgotUserMailsTheSignInOfAKnownNameOrAddressOnly()
        Dim mail As String = IO.Path.Combine(SiteSession.DataFolder, "Mail")
        ' Sent mail lands as files in the data folder's Mail; before the first mail that folder
        ' may not exist, so an empty list stands for it.
        Dim sent As Func(Of String()) = Function() If(IO.Directory.Exists(mail), IO.Directory.GetFiles(mail), New String() {})
        Dim before As String() = sent()
        Dim s As New SiteSession()
        s.Open("Security/SignInMobile.aspx")
        s.SetField("UserName", "nobody")
        s.Click("EmailLinkButton")
        Assert.Contains("Security/ForgotUserMobile.aspx", s.Url)
        s.Click("SendButton")
        Assert.Contains("Security/ForgotUserMobile.aspx", s.Url)
        Assert.False(String.IsNullOrEmpty(LabelText(s.Html, "_Message")))
        Assert.Empty(sent().Except(before))

        s.SetField("UserName", "rita@example.com")
        s.Click("SendButton")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
        ' Single requires exactly one new file, addressed to rita and holding her password.
        Dim text As String = IO.File.ReadAllText(sent().Except(before).Single())
        Assert.Contains("To: rita@example.com", text)
        Assert.Contains("recruit", text)
    End Sub

End Class
