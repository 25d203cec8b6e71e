Imports System.Text.RegularExpressions
Imports Xunit

Public Class SignInTests

    Private Shared Function LabelText(html As String, id As String) As String
        Dim m As Match = Regex.Match(html, "id=""[^""]*" & id & """[^>]*>(?<text>[^<]*)<")
        Return If(m.Success, m.Groups("text").Value.Trim(), Nothing)
    End Function

    <Fact>
    Public Sub SignedOutUserSignsInLandsOnStartAndSignsOut()
        Dim s As New SiteSession()
        s.Open("")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)

        s.SetField("UserName", "admin")
        s.SetField("Password", "admin")
        s.Click("OKButton")
        Assert.Contains("/StartMobile.aspx", s.Url)
        Assert.Equal("admin", LabelText(s.Html, "_UserStatusLbl"))

        s.Click("_SignIn")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
        s.Open("Menu Panels/StartMobile.aspx")
        Assert.Contains("Security/SignInMobile.aspx", s.Url)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrNoUserNameStaysOnSignInAndSaysWhy()
        For Each attempt As String() In {New String() {"admin", "wrong"}, New String() {"", "admin"}}
            Dim s As New SiteSession()
            s.Open("Security/SignInMobile.aspx")
            Dim greeting As String = LabelText(s.Html, "LoginMessage")
            s.SetField("UserName", attempt(0))
            s.SetField("Password", attempt(1))
            s.Click("OKButton")
            Assert.Contains("Security/SignInMobile.aspx", s.Url)
            Dim message As String = LabelText(s.Html, "LoginMessage")
            Assert.False(String.IsNullOrEmpty(message))
            Assert.NotEqual(greeting, message)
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
            s.Open("Menu Panels/StartMobile.aspx")
            s.Open(link.Groups("href").Value)
            Assert.EndsWith("/" & link.Groups("table").Value & "/Show-" & link.Groups("table").Value & "-Table-Mobile.aspx", s.Url)
            Assert.DoesNotContain("alert(", s.Html)
        Next
    End Sub

End Class
