Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The desktop pages of User, Role and UserRole (on the desktop master page and page class), driven through the running site.
Public Class DesktopUserRoleTests

    ''' <summary>
    ''' Page addresses relative to the site root.
    ''' </summary>
    Private Const Users As String = "User/Show-User-Table.aspx"
    Private Const Roles As String = "Role/Show-Role-Table.aspx"
    Private Const UserRoles As String = "UserRole/Show-UserRole-Table.aspx"

    ' Adds a user through the list's New button (its Add page opens as a pop-up); the last name is the user name.
    Private Shared Sub AddUser(s As SiteSession, name As String, password As String)
        ' The user name and last name are both set to name, so searching by name finds the user.
        ' Later lists show the user as "name, Quinn".
        s.Open(Users)
        s.ClickPopup("NewButton")
        s.SetField("UserName0", name)
        s.SetField("Password", password)
        s.SetField("Firstname", "Quinn")
        s.SetField("Lastname", name)
        s.SetField("Email", name & "@example.com")
        s.SetField("Phone", "555-0177")
        s.Click("SaveButton")
    End Sub

    ' Opens the Edit page of the one row that the list's search finds, through the row's Edit button.
    Private Shared Sub EditRow(s As SiteSession, list As String, search As String)
        ' The bare "EditRowButton" is found only when the search leaves a single row.
        s.Open(list)
        s.SetField("SearchText", search)
        s.Click("SearchButton")
        s.ClickPopup("EditRowButton")
    End Sub

    ' Opens the quick selector of the field id on the page in s, searches it, and returns the key that its one row hands back.
    Private Shared Function Pick(s As SiteSession, id As String, search As String) As String
        ' Takes the selector address from the field's onClick. The pattern needs the field id to
        ' end with id.
        Dim opener = Regex.Match(WebUtility.HtmlDecode(s.Html), "id=""\w*" & id & """ onClick=""initializePopupPage\(this, '([^']*)'")
        Assert.True(opener.Success, id & " opens no selector")
        ' The session moves to the selector page, so callers reopen their own page afterwards.
        s.Open(opener.Groups(1).Value)
        s.SetField("Search", search)
        ' Returns the key of the first row the search leaves. A failed match gives an empty
        ' string.
        Return Regex.Match(WebUtility.HtmlDecode(s.Click("SearchButton")), "selectorMultiSelectRowClick\(this, '\w*', '([^']*)'").Groups(1).Value
    End Function

    <Fact>
    Public Sub Users_ListSearchesFiltersSortsPagesAndExports()
        Dim s = SiteSession.SignedIn()
        ' The seeded user is listed by user name.
        Assert.Contains("rita", SiteSession.Cells(s.Open(Users), "UserName0"))
        s.SetField("SearchText", "Rivera")
        ' Searching by last name narrows the list to that one user.
        Assert.Equal({"rita"}, SiteSession.Cells(s.Click("SearchButton"), "UserName0"))
        Dim file = s.Click("ExcelButton")
        Assert.Contains("rita@example.com", file)
        Assert.DoesNotContain("admin@example.com", file)
        ' The export holds only the searched row, with no HTML page appended.
        Assert.DoesNotContain("<html", file)

        ' The list is reopened to start from no search.
        s.Open(Users)
        s.SetField("SearchText", "")
        s.SetField("LastnameFilter", "Admin")
        Assert.Equal({"admin"}, SiteSession.Cells(s.Click("FilterButton"), "UserName0"))
        s.SetField("LastnameFilter", "--ANY--")
        s.SetField("OrderSort", "Lastname Desc")
        Dim names = SiteSession.Cells(s.Click("OrderSort"), "Lastname")
        ' An ordinal descending comparison puts lowercase before uppercase. The page's order must
        ' match it exactly.
        Assert.Equal(names.OrderByDescending(Function(n) n, StringComparer.Ordinal), names)
        s.SetField("Pagination$_PageSize", "1")
        Dim first = SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "Lastname")
        ' Page size 1 leaves a single row, and the next page must show a different one.
        Assert.Equal(1, first.Count)
        Assert.NotEqual(first, SiteSession.Cells(s.Click("Pagination$_NextPage"), "Lastname"))
    End Sub

    <Fact>
    Public Sub Roles_ListSearchesFiltersSortsPagesAndExports()
        Dim s = SiteSession.SignedIn()
        Assert.Contains("Recruiter", SiteSession.Cells(s.Open(Roles), "RoleName"))
        s.SetField("SearchText", "Recruit")
        ' "Recruit" matches one role only.
        Assert.Equal({"Recruiter"}, SiteSession.Cells(s.Click("SearchButton"), "RoleName"))
        Dim file = s.Click("ExcelButton")
        Assert.Contains("Recruiter", file)
        Assert.DoesNotContain("Administrator", file)

        s.Open(Roles)
        s.SetField("SearchText", "")
        s.SetField("RoleNameFilter", "Administrator")
        Assert.Equal({"Administrator"}, SiteSession.Cells(s.Click("FilterButton"), "RoleName"))
        s.SetField("RoleNameFilter", "--ANY--")
        s.SetField("OrderSort", "RoleName Desc")
        Dim names = SiteSession.Cells(s.Click("OrderSort"), "RoleName")
        ' The same ordinal check is applied to role names.
        Assert.Equal(names.OrderByDescending(Function(n) n, StringComparer.Ordinal), names)
        s.SetField("Pagination$_PageSize", "1")
        Dim first = SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "RoleName")
        Assert.Equal(1, first.Count)
        Assert.NotEqual(first, SiteSession.Cells(s.Click("Pagination$_NextPage"), "RoleName"))
    End Sub

    <Fact>
    Public Sub UserRoles_ListFiltersSortsPagesAndExports()
        Dim s = SiteSession.SignedIn()
        ' The user column shows "last, first".
        Assert.Contains("Rivera, Rita", SiteSession.Cells(s.Open(UserRoles), "UserId0"))
        ' The filters take the keys their quick selectors hand back: rita is user 2, Administrator role 1.
        s.SetField("UserIDFilter", "2")
        Assert.Equal({"Rivera, Rita"}, SiteSession.Cells(s.Click("FilterButton"), "UserId0"))
        Dim file = s.Click("ExcelButton")
        Assert.Contains("Rivera, Rita", file)
        Assert.DoesNotContain("Admin, Ada", file)

        s.Open(UserRoles)
        ' Role key 1 must leave no Recruiter rows.
        s.SetField("RoleIDFilter", "1")
        Dim html = s.Click("FilterButton")
        Assert.Contains("Admin, Ada", SiteSession.Cells(html, "UserId0"))
        Assert.DoesNotContain("Recruiter", SiteSession.Cells(html, "RoleID"))
        s.SetField("RoleIDFilter", "--ANY--")
        s.SetField("OrderSort", "UserID Desc")
        ' Descending by key moves user 1 off the top.
        Assert.NotEqual("Admin, Ada", SiteSession.Cells(s.Click("OrderSort"), "UserId0")(0))
        s.SetField("OrderSort", "UserID Asc")
        ' Ascending by key puts users 1 and 2 first.
        Assert.Equal({"Admin, Ada", "Rivera, Rita"}, SiteSession.Cells(s.Click("OrderSort"), "UserId0").GetRange(0, 2))
        s.SetField("Pagination$_PageSize", "1")
        Dim first = SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "UserId0")
        Assert.Equal(1, first.Count)
        Assert.NotEqual(first, SiteSession.Cells(s.Click("Pagination$_NextPage"), "UserId0"))
    End Sub

    <Fact>
    Public Sub Users_NewEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        ' A unique name so that search, edit and delete each reach only this user.
        Dim name = "Quill" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddUser(s, name, "pw")
        EditRow(s, Users, name)
        Assert.Contains("/User/Edit-User.aspx", s.Url)
        Dim showUrl = s.Url.Replace("Edit-User", "Show-User")
        s.SetField("Firstname", "Quentin")
        s.Click("SaveButton")
        Assert.Equal({"Quentin"}, SiteSession.Cells(s.Open(showUrl), "Firstname"))

        s.Open(Users)
        s.SetField("SearchText", name)
        s.Click("SearchButton")
        ' The search leaves one row, so the bare Delete button deletes it, and the returned list
        ' is empty.
        Assert.Empty(SiteSession.Cells(s.Click("DeleteRowButton"), "UserName0"))
    End Sub

    <Fact>
    Public Sub Roles_NewEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        Dim name = "Scout" & Guid.NewGuid().ToString("N").Substring(0, 6)
        s.Open(Roles)
        s.ClickPopup("NewButton")
        s.SetField("RoleName", name)
        s.Click("SaveButton")
        ' EditRow finds the role just saved by its unique name.
        EditRow(s, Roles, name)
        Assert.Contains("/Role/Edit-Role.aspx", s.Url)
        Dim showUrl = s.Url.Replace("Edit-Role", "Show-Role")
        s.SetField("RoleName", name & "X")
        s.Click("SaveButton")
        Assert.Equal({name & "X"}, SiteSession.Cells(s.Open(showUrl), "RoleName"))

        s.Open(Roles)
        s.SetField("SearchText", name)
        s.Click("SearchButton")
        ' Same single-row delete as for users.
        Assert.Empty(SiteSession.Cells(s.Click("DeleteRowButton"), "RoleName"))
    End Sub

    <Fact>
    Public Sub UserRoles_NewEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        Dim name = "Tate" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddUser(s, name, "pw")
        s.Open(UserRoles)
        s.ClickPopup("NewButton")
        Dim addUrl = s.Url
        ' Pick leaves the session on the selector page, so the Add page is reopened next by its
        ' saved address.
        Dim userId = Pick(s, "UserId0", name)
        s.Open(addUrl)
        s.SetField("UserId0", userId)
        ' Role key 2; the filter below finds the row by the picked user key.
        s.SetField("RoleID", "2")
        s.Click("SaveButton")
        s.Open(UserRoles)
        s.SetField("UserIDFilter", userId)
        Assert.Equal({name & ", Quinn"}, SiteSession.Cells(s.Click("FilterButton"), "UserId0"))

        s.ClickPopup("EditRowButton")
        Assert.Contains("/UserRole/Edit-UserRole.aspx", s.Url)
        Dim showUrl = s.Url.Replace("Edit-UserRole", "Show-UserRole")
        ' Key 1 shows as Administrator on the Show page.
        s.SetField("RoleID", "1")
        s.Click("SaveButton")
        Assert.Equal({"Administrator"}, SiteSession.Cells(s.Open(showUrl), "RoleID"))

        s.Open(UserRoles)
        s.SetField("UserIDFilter", userId)
        s.Click("FilterButton")
        ' The user key filter leaves one row, so the bare Delete button removes it.
        Assert.Empty(SiteSession.Cells(s.Click("DeleteRowButton"), "UserId0"))
    End Sub

    <Fact>
    Public Sub User_RolesAddedFromTheUsersPage()
        Dim s = SiteSession.SignedIn()
        Dim name = "Rowe" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddUser(s, name, "pw")
        EditRow(s, Users, name)
        Dim showUrl = s.Url.Replace("Edit-User", "Show-User")
        s.Open(showUrl)
        ' The Add page comes with the user chosen (Add-UserRole.aspx?UserId0=...); Recruiter is role 2.
        s.ClickPopup("NewButton")
        ' The user's option is present on the Add page opened from the Show page.
        Assert.Contains(">" & name & ", Quinn</option>", s.Html)
        s.SetField("RoleID", "2")
        s.Click("SaveButton")
        Assert.Equal({"Recruiter"}, SiteSession.Cells(s.Open(showUrl), "RoleID"))
    End Sub

    <Fact>
    Public Sub Role_UsersAddedFromTheRolesPage()
        Dim s = SiteSession.SignedIn()
        ' Separate unique names for the role and the user.
        Dim role = "Ward" & Guid.NewGuid().ToString("N").Substring(0, 6), name = "Ulm" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddUser(s, name, "pw")
        s.Open(Roles)
        s.ClickPopup("NewButton")
        s.SetField("RoleName", role)
        s.Click("SaveButton")
        EditRow(s, Roles, role)
        Dim showUrl = s.Url.Replace("Edit-Role", "Show-Role")
        s.Open(showUrl)
        ' The Add page comes with the role chosen (Add-UserRole.aspx?RoleID=...).
        s.ClickPopup("NewButton")
        Dim addUrl = s.Url
        ' The role's option is present on the Add page opened from the role's Show page.
        Assert.Contains(">" & role & "</option>", s.Html)
        Dim userId = Pick(s, "UserId0", name)
        s.Open(addUrl)
        s.SetField("UserId0", userId)
        s.Click("SaveButton")
        Assert.Equal({name & ", Quinn"}, SiteSession.Cells(s.Open(showUrl), "UserId0"))
    End Sub

    <Fact>
    Public Sub SecondRoleOfAUser_IsRefusedAndNothingSaved()
        Dim s = SiteSession.SignedIn()
        s.Open(UserRoles)
        s.ClickPopup("NewButton")
        ' User 2 already holds a role, so adding a second one breaks the unique constraint on
        ' UserRole.UserID.
        s.SetField("UserId0", "2")
        s.SetField("RoleID", "1")
        s.Click("SaveButton")
        Assert.Contains("UNIQUE constraint failed: UserRole.UserID", s.Html)
        s.Open(UserRoles)
        s.SetField("UserIDFilter", "2")
        ' The filtered list still shows only the original role, so nothing was saved.
        Assert.Equal({"Recruiter"}, SiteSession.Cells(s.Click("FilterButton"), "RoleID"))
    End Sub

    <Fact>
    Public Sub QuickSelectors_ListSearchAndHandThePickBackToTheirOpeners()
        Dim s = SiteSession.SignedIn()
        s.Open(UserRoles)
        ' The user filter's selector hands back key 2 for the searched user.
        Assert.Equal("2", Pick(s, "UserIDFilter", "Rivera"))
        Assert.Equal({"Rivera, Rita"}, SiteSession.Cells(s.Html, "QuickSelectorItem"))
        Assert.Matches("<select [^>]*id=""\w*QSSelection"" [^>]*data-target=""\w*UserIDFilter""", s.Html)
        s.Open(UserRoles)
        Assert.Equal("1", Pick(s, "RoleIDFilter", "Admin"))
        Assert.Equal({"Administrator"}, SiteSession.Cells(s.Html, "QuickSelectorItem"))
        ' The role selector commits key 1 with its name as the text.
        Assert.Contains("'1', 'Administrator', '');CommitSelection();", WebUtility.HtmlDecode(s.Html))
        s.Open(Roles)
        ' For these filters the handed-back key is the text itself, not an ID.
        Assert.Equal("Recruiter", Pick(s, "RoleNameFilter", "Recruit"))
        s.Open(Users)
        Assert.Equal("Rivera", Pick(s, "LastnameFilter", "Rivera"))
    End Sub

    <Fact>
    Public Sub UserAddedOnTheDesktopPages_SignsIn()
        Dim name = "Sage" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddUser(SiteSession.SignedIn(), name, "secret7")
        ' A fresh session starts signed out.
        Dim s As New SiteSession()
        s.Open("Security/SignInMobile.aspx")
        s.SetField("UserName", name)
        s.SetField("Password", "secret7")
        s.Click("OKButton")
        ' A successful sign-in leaves the sign-in page, and the status label shows the user name.
        Assert.DoesNotContain("SignInMobile", s.Url)
        Assert.Equal({name}, SiteSession.Cells(s.Html, "_UserStatusLbl"))
    End Sub

End Class
