Imports System.Text.RegularExpressions
Imports Xunit

' The mobile pages of User, Role and UserRole, driven through the running site.
Public Class UserRoleTests

    ' The page's HTML without the <wbr/> breaks, so field values read whole.
    Private Shared Function Plain(html As String) As String
        Return html.Replace("<wbr/>", "")
    End Function

    ' The value of the option shown as text in the list whose name ends with id.
    Friend Shared Function OptionValue(html As String, id As String, text As String) As String
        ' The list is found by a name attribute that ends in "$" plus id. Singleline lets ".*?"
        ' run across lines, and because the match is lazy it stops at the first closing select, so
        ' only that one list is searched. If no list matches, list.Value is empty and the assert
        ' below fails.
        Dim list As Match = Regex.Match(html, "<select[^>]*name=""[^""]*\$" & id & """.*?</select>", RegexOptions.Singleline)
        ' The text is HTML-encoded and then regex-escaped to match how the page writes option
        ' text, so an "&" in a name is sought as "&amp;". The value attribute must come right
        ' before ">", so only options written that way are found.
        Dim item As Match = Regex.Match(list.Value, "value=""([^""]*)"">" & Regex.Escape(System.Net.WebUtility.HtmlEncode(text)) & "<")
        ' The test fails with the missing option and list named, instead of going on with an empty
        ' value.
        Assert.True(item.Success, text & " is not offered in " & id)
        Return item.Groups(1).Value
    End Function

    ''' <summary>
    ''' Six hex digits from a fresh GUID ("N" format has no hyphens) keep names from clashing with
    ''' seeded rows or earlier runs. For example, "Ames" becomes "Ames" followed by six lowercase
    ''' hex characters.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    ' Adds a user through the list's New button; the last name is the user name, so a search finds it.
    Private Shared Sub AddUser(s As SiteSession, name As String, password As String, firstname As String)
        s.Open("User/Show-User-Table-Mobile.aspx")
        s.Click("NewButton")
        s.SetField("UserName0", name)
        s.SetField("Password", password)
        s.SetField("Firstname", firstname)
        s.SetField("Lastname", name)
        s.SetField("Email", name & "@example.com")
        s.SetField("Phone", "555-0199")
        ' The session is left on whatever page the save leads to. Callers that expect the save to
        ' be refused read s.Url and s.Html afterwards.
        s.Click("SaveButton")
    End Sub

    ' Adds a user role through the list's New button, picking the user by its display text and the role by name.
    Private Shared Sub AddUserRole(s As SiteSession, userDisplay As String, roleName As String)
        s.Open("UserRole/Show-UserRole-Table-Mobile.aspx")
        ' The Add page's HTML is kept from the click because both option values are read from it
        ' before either field is set.
        Dim html As String = s.Click("NewButton")
        ' Callers pass the display text as "Lastname, Firstname". The form posts the option's
        ' value, not its text, so the value is looked up.
        s.SetField("UserId0", OptionValue(html, "UserId0", userDisplay))
        s.SetField("RoleID", OptionValue(html, "RoleID", roleName))
        s.Click("SaveButton")
    End Sub

    ''' <summary>
    ''' Searches the user list by last name and clicks the view button in the result, returning the
    ''' user's show page. With a unique last name, the search leaves that user alone to view.
    ''' </summary>
    Private Shared Function ShowUser(s As SiteSession, lastname As String) As String
        s.Open("User/Show-User-Table-Mobile.aspx")
        s.SetField("SearchText", lastname)
        s.Click("SearchButton")
        Return s.Click("ViewRowButton")
    End Function

    ''' <summary>
    ''' The same search-then-view path as ShowUser, for the role list, searched by role name.
    ''' </summary>
    Private Shared Function ShowRole(s As SiteSession, roleName As String) As String
        s.Open("Role/Show-Role-Table-Mobile.aspx")
        s.SetField("SearchText", roleName)
        s.Click("SearchButton")
        Return s.Click("ViewRowButton")
    End Function

    <Fact>
    Public Sub User_ListSearchPageAndShow()
        ' Relies on the seeded users admin and rita, where rita's last name is Rivera and she
        ' holds the Recruiter role.
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("User/Show-User-Table-Mobile.aspx")
        Assert.Contains("admin", SiteSession.Cells(html, "UserName0"))
        Assert.Contains("rita", SiteSession.Cells(html, "UserName0"))

        ' A page size of 1 must cut the list to a single row.
        s.SetField("_PageSize", "1")
        Assert.Equal(1, SiteSession.Cells(s.Click("_PageSizeButton"), "UserName0").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "UserName0").Count > 1)

        s.SetField("SearchText", "Rivera")
        Assert.Equal({"rita"}, SiteSession.Cells(s.Click("SearchButton"), "UserName0"))
        ' Plain joins the broken field values so the e-mail address can be found whole.
        html = Plain(s.Click("ViewRowButton"))
        Assert.Contains("/User/Show-User-Mobile.aspx", s.Url)
        Assert.Contains("rita@example.com", html)
        Assert.Equal({"Recruiter"}, SiteSession.Cells(html, "RoleID"))
    End Sub

    <Fact>
    Public Sub User_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        ' Two users are added so the list shows both, while only the first is edited and deleted.
        Dim first = Unique("Ames"), second = Unique("Baker")
        AddUser(s, first, "pw1", "Anna")
        AddUser(s, second, "pw2", "Bert")
        Dim html = s.Open("User/Show-User-Table-Mobile.aspx")
        Assert.Contains(first, SiteSession.Cells(html, "UserName0"))
        Assert.Contains(second, SiteSession.Cells(html, "UserName0"))

        ShowUser(s, first)
        s.Click("EditButton")
        s.SetField("Firstname", "Annette")
        html = s.Click("SaveButton")
        Assert.Contains("Annette", Plain(html))

        ' Delete is clicked on the page the save returned to. A search for the unique name must
        ' then find no rows.
        s.Click("DeleteButton")
        s.SetField("SearchText", first)
        Assert.Empty(SiteSession.Cells(s.Click("SearchButton"), "UserName0"))
    End Sub

    <Fact>
    Public Sub AddWithoutRequiredValueStaysAndSaysWhatIsMissing()
        Dim s = SiteSession.SignedIn()
        Dim name = Unique("Nofirst")
        ' An empty first name must keep the browser on the Add page and show the required-value
        ' message.
        AddUser(s, name, "pw", "")
        Assert.Contains("/User/Add-User-Mobile.aspx", s.Url)
        Assert.Contains("First Name: a value is required.", s.Html)

        ' A role saved with no name must be refused in the same way.
        s.Open("Role/Show-Role-Table-Mobile.aspx")
        s.Click("NewButton")
        s.Click("SaveButton")
        Assert.Contains("/Role/Add-Role-Mobile.aspx", s.Url)
        Assert.Contains("Role Name: a value is required.", s.Html)

        ' Confirms the refused user was never stored.
        s.Open("User/Show-User-Table-Mobile.aspx")
        s.SetField("SearchText", name)
        Assert.Empty(SiteSession.Cells(s.Click("SearchButton"), "UserName0"))
    End Sub

    <Fact>
    Public Sub UserAddedWithARoleSignsIn()
        Dim admin = SiteSession.SignedIn()
        Dim name = Unique("Carter")
        AddUser(admin, name, "secret1", "Cleo")
        ' AddUser sets the last name to the user name, so the user's display text is name & ",
        ' Cleo".
        AddUserRole(admin, name & ", Cleo", "Recruiter")

        ' A new, unsigned session, so the sign-in uses only the new user's credentials.
        Dim s As New SiteSession()
        s.Open("Security/SignInMobile.aspx")
        s.SetField("UserName", name)
        s.SetField("Password", "secret1")
        s.Click("OKButton")
        Assert.DoesNotContain("SignInMobile", s.Url)
        ' After sign-in, the status label must show exactly the new user name.
        Assert.Equal({name}, SiteSession.Cells(s.Html, "_UserStatusLbl"))
    End Sub

    <Fact>
    Public Sub Role_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("Role/Show-Role-Table-Mobile.aspx")
        Assert.Contains("Administrator", SiteSession.Cells(html, "RoleName"))
        Assert.Contains("Recruiter", SiteSession.Cells(html, "RoleName"))

        s.SetField("_PageSize", "1")
        Assert.Equal(1, SiteSession.Cells(s.Click("_PageSizeButton"), "RoleName").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "RoleName").Count > 1)

        s.SetField("SearchText", "Admin")
        Assert.Equal({"Administrator"}, SiteSession.Cells(s.Click("SearchButton"), "RoleName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("/Role/Show-Role-Mobile.aspx", s.Url)
        Assert.Contains("Administrator", Plain(html))
        ' The role's show page lists the users holding it, and the seeded admin user appears as
        ' "Admin, Ada".
        Assert.Contains("Admin, Ada", SiteSession.Cells(html, "UserId0"))
    End Sub

    <Fact>
    Public Sub Role_SortIsKeptOnComingBackToTheList()
        Dim s = SiteSession.SignedIn()
        s.Open("Role/Show-Role-Table-Mobile.aspx")
        ' The list is sorted descending, left for a show page, then reopened by URL, and the order
        ' must still hold.
        s.SetField("OrderSort", "RoleName Desc")
        s.Click("OrderSort")
        s.Click("ViewRowButton")
        Dim names = SiteSession.Cells(s.Open("Role/Show-Role-Table-Mobile.aspx"), "RoleName")
        ' FindAll keeps only the two seeded names, so roles added by other tests don't affect the
        ' comparison.
        Assert.Equal({"Recruiter", "Administrator"}, names.FindAll(Function(n) n = "Recruiter" OrElse n = "Administrator"))
    End Sub

    <Fact>
    Public Sub Role_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Interviewer"), second = Unique("Manager")
        For Each name In {first, second}
            s.Open("Role/Show-Role-Table-Mobile.aspx")
            s.Click("NewButton")
            s.SetField("RoleName", name)
            s.Click("SaveButton")
        Next
        Dim names = SiteSession.Cells(s.Open("Role/Show-Role-Table-Mobile.aspx"), "RoleName")
        Assert.Contains(first, names)
        Assert.Contains(second, names)

        ShowRole(s, first)
        s.Click("EditButton")
        ' The edited name gets an "X" suffix. If the later search matches substrings, searching
        ' the original name would still find the edited row, so an empty result shows that row was
        ' deleted.
        s.SetField("RoleName", first & "X")
        Assert.Contains(first & "X", Plain(s.Click("SaveButton")))

        s.Click("DeleteButton")
        s.SetField("SearchText", first)
        Assert.Empty(SiteSession.Cells(s.Click("SearchButton"), "RoleName"))
    End Sub

    <Fact>
    Public Sub UserRole_ListFilterPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("UserRole/Show-UserRole-Table-Mobile.aspx")
        Assert.Contains("Admin, Ada", SiteSession.Cells(html, "UserId0"))
        Assert.Contains("Rivera, Rita", SiteSession.Cells(html, "UserId0"))

        s.SetField("_PageSize", "1")
        Assert.Equal(1, SiteSession.Cells(s.Click("_PageSizeButton"), "UserId0").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "UserId0").Count > 1)

        ' The filter posts an option value, so it is looked up in the current page by its display
        ' text.
        s.SetField("UserIDFilter", OptionValue(s.Html, "UserIDFilter", "Rivera, Rita"))
        Assert.Equal({"Rivera, Rita"}, SiteSession.Cells(s.Click("FilterButton"), "UserId0"))
        html = s.Click("ViewRowButton")
        Assert.Contains("/UserRole/Show-UserRole-Mobile.aspx", s.Url)
        ' On the user-role show page the user is a link; clicking UserId0 below follows it to that
        ' user's page.
        Assert.Contains(">Rivera, Rita</a>", html)

        s.Click("UserId0")
        Assert.Contains("/User/Show-User-Mobile.aspx", s.Url)
        Assert.Contains("rita@example.com", Plain(s.Html))
    End Sub

    <Fact>
    Public Sub UserRole_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Dunn"), second = Unique("Evans")
        AddUser(s, first, "pw", "Dora")
        AddUser(s, second, "pw", "Eli")
        AddUserRole(s, first & ", Dora", "Recruiter")
        AddUserRole(s, second & ", Eli", "Administrator")
        Dim html = s.Open("UserRole/Show-UserRole-Table-Mobile.aspx")
        Assert.Contains(first & ", Dora", SiteSession.Cells(html, "UserId0"))
        Assert.Contains(second & ", Eli", SiteSession.Cells(html, "UserId0"))

        ' Narrows the list to the first user's role row, then opens it and edits it, moving the
        ' role from Recruiter to Administrator.
        s.SetField("UserIDFilter", OptionValue(html, "UserIDFilter", first & ", Dora"))
        s.Click("FilterButton")
        s.Click("ViewRowButton")
        html = s.Click("EditButton")
        s.SetField("RoleID", OptionValue(html, "RoleID", "Administrator"))
        s.Click("SaveButton")
        Assert.Contains("/UserRole/Show-UserRole-Mobile.aspx", s.Url)
        ' Following the role link leads to the Administrator role's page, whose user list must now
        ' include the first user.
        s.Click("RoleID")
        Assert.Contains(first & ", Dora", SiteSession.Cells(s.Html, "UserId0"))

        ShowUser(s, first)
        ' On the user's page, a second view click opens the user-role row listed there, which is
        ' then deleted. After that the user's page must show no RoleID cells.
        s.Click("ViewRowButton")
        s.Click("DeleteButton")
        Assert.Empty(SiteSession.Cells(ShowUser(s, first), "RoleID"))
    End Sub

End Class
