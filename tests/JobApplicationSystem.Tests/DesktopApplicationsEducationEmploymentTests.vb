Imports System.Net
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Xunit

' The desktop pages of Applications, Education and EmploymentHistory, driven through the running site.
Public Class DesktopApplicationsEducationEmploymentTests

    Private Const GroupBy As String = "Applications/Group-By-Applications-Table.aspx"
    Private Const Gallery As String = "Applications/Show-Applications-Gallery.aspx"
    Private Const EducationList As String = "Education/Show-Education-Table.aspx"
    Private Const EmploymentList As String = "EmploymentHistory/Show-EmploymentHistory-Table.aspx"

    Private Shared ReadOnly Sample As String() = {"John Smith", "Mary Jones", "Peter Brown"}

    ''' <summary>
    ''' Appends the first six hex digits of a fresh GUID to the prefix ("N" format has no hyphens),
    ''' so Unique("Quinn") gives something like "Quinn3fa9c2". Each run's rows can then be found by
    ''' search and deleted without touching the seeded data.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    ' Runs SQL on the site's database.
    Private Shared Sub Sql(text As String, ParamArray values As Object())
        ' A new connection to the site's own database file is opened on each call, so rows written
        ' here are seen by the site on its next request. The connection and the command are
        ' disposed when the block ends.
        Using conn As New SqliteConnection("Data Source=" & SiteSession.DatabaseFile & ";Version=3"), cmd = conn.CreateCommand()
            conn.Open()
            cmd.CommandText = text
            ' Parameters are bound by position: values(0) becomes @p0, values(1) becomes @p1, and
            ' so on. The SQL text must use those names. With no values the statement runs as
            ' written.
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteNonQuery discards any result rows, so this helper serves only inserts and
            ' deletes. A text holding several statements separated by semicolons is also passed to
            ' it, as in the education and employment cleanup.
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The list page is opened afresh before searching, so filters, sort or page size set earlier
    ''' do not carry into the result. The returned HTML is the page after the search.
    ''' </summary>
    Private Shared Function Search(s As SiteSession, list As String, text As String) As String
        s.Open(list)
        s.SetField("SearchText", text)
        Return s.Click("SearchButton")
    End Function

    <Fact>
    Public Sub GroupBy_ListsSearchesFiltersSortsPagesAndExpands()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(GroupBy)
        ' Only the first three cells are compared, because other tests add applications further
        ' down the list.
        Assert.Equal(Sample, SiteSession.Cells(html, "FirstName").GetRange(0, 3))
        ' The first application opens with its education and employment; the others open with the expand button.
        Assert.Contains("State University", SiteSession.Cells(html, "SchoolName"))
        ' City College is found only after Mary Jones's row is expanded, so its absence here shows
        ' that the second application starts collapsed.
        Assert.DoesNotContain("City College", SiteSession.Cells(html, "SchoolName"))
        Assert.Contains("Acme Software", SiteSession.Cells(html, "EmployerName"))
        html = s.Click(SiteSession.RowButton(html, "ExpandRowButton", "FirstName", "Mary Jones"))
        Assert.Contains("City College", SiteSession.Cells(html, "SchoolName"))
        Assert.Contains("Northwind Traders", SiteSession.Cells(html, "EmployerName"))

        s.SetField("SearchText", "Jones")
        Assert.Equal({"Mary Jones"}, SiteSession.Cells(s.Click("SearchButton"), "FirstName"))
        ' The search text is cleared so that the last-name filter alone narrows the list.
        s.SetField("SearchText", "")
        s.SetField("LastNameFilter", "Brown")
        Assert.Equal({"Peter Brown"}, SiteSession.Cells(s.Click("FilterButton"), "FirstName"))
        ' The department filter reaches the department through the application's job opening.
        s.SetField("LastNameFilter", "--ANY--")
        s.SetField("NameFilter", "Sales")
        Assert.Equal({"Mary Jones"}, SiteSession.Cells(s.Click("FilterButton"), "FirstName"))
        ' "--ANY--" resets a filter; both filters are reset so that the sort below sees every row.
        s.SetField("NameFilter", "--ANY--")
        ' Descending by last name puts Smith, Jones, Brown in that order. The FirstName cell holds
        ' the full name, so the expected list reads "John Smith", "Mary Jones", "Peter Brown".
        ' FindAll keeps only the sample names, so rows added by other tests do not disturb the
        ' order check.
        s.SetField("OrderSort", "LastName Desc")
        html = s.Click("OrderSort")
        Assert.Equal({"John Smith", "Mary Jones", "Peter Brown"}, SiteSession.Cells(html, "FirstName").FindAll(Function(n) Sample.Contains(n)))

        ' The page size takes effect only when its button is clicked. With a size of 2 the first
        ' page holds two names, and the next page must share none of them.
        s.SetField("Pagination$_PageSize", "2")
        Dim first = SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "FirstName")
        Assert.Equal(2, first.Count)
        Assert.Empty(SiteSession.Cells(s.Click("Pagination$_NextPage"), "FirstName").FindAll(Function(n) first.Contains(n)))
    End Sub

    <Fact>
    Public Sub GroupBy_ExcelHoldsTheListedRowsAndCsvAboveTenThousand()
        Dim s = SiteSession.SignedIn()
        ' The export follows the search, so the file holds Mary Jones's e-mail address but not
        ' John Smith's.
        Search(s, GroupBy, "Jones")
        Dim file = s.Click("ExcelButton")
        Assert.Equal("application/vnd.ms-excel", s.ContentType)
        Assert.Contains("mary.jones@example.com", file)
        Assert.DoesNotContain("john.smith@example.com", file)

        ' More than 10000 rows are sent as CSV.
        Dim marker = Unique("Bulk")
        ' The recursive CTE counts i from 1 to 10001 and inserts 10001 applications named Row1 to
        ' Row10001, each with the marker as its last name. That is one row more than 10000, so the
        ' export switches to CSV.
        Sql("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 10001) INSERT INTO Applications (FirstName, LastName) SELECT 'Row' || i, @p0 FROM n", marker)
        Try
            Search(s, GroupBy, marker)
            ' Trim drops the trailing newline, so splitting on LF leaves no empty last entry. One
            ' header line plus 10001 data lines gives 10002, and lines(1) is the first data line,
            ' whose quoted first field must be Row1.
            Dim lines = s.Click("ExcelButton").Trim().Split(ControlChars.Lf)
            Assert.StartsWith("text/csv", s.ContentType)
            Assert.Equal(10002, lines.Length)
            Assert.StartsWith("""Row1""", lines(1))
        Finally
            ' The Finally deletes every marked row even when an assertion fails, so the other
            ' tests never see 10001 extra applications.
            Sql("DELETE FROM Applications WHERE LastName = @p0", marker)
        End Try
    End Sub

    <Fact>
    Public Sub Gallery_ShowsPhotosAndSearchesFiltersSortsAndPages()
        Dim s = SiteSession.SignedIn()
        Dim name = Unique("Pictured")
        ' These bytes are stored as the application's photo and later compared byte for byte with
        ' what the photo link serves.
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAQAAAAECAIAAAAmkwkpAAAAEElEQVR4nGP4z8AARwzEcQCukw/x0F8jngAAAABJRU5ErkJggg==")
        Sql("INSERT INTO Applications (FirstName, LastName, Photo) VALUES ('Pat', @p0, @p1)", name, png)
        Dim html = Search(s, Gallery, name)
        ' Empty LastName cells are dropped before comparing, so only the one searched application
        ' must remain.
        Assert.Equal({name}, SiteSession.Cells(html, "LastName").FindAll(Function(n) n <> ""))
        ' The photo is an image input whose name ends in $Photo. Its src is HTML-decoded (for
        ' example &amp; becomes &) before it is opened to fetch the stored bytes.
        s.Open(WebUtility.HtmlDecode(Regex.Match(html, "<input type=""image"" name=""[^""]*\$Photo""[^>]* src=""([^""]*)""").Groups(1).Value))
        Assert.Equal("image/png", s.ContentType)
        Assert.Equal(png, s.Bytes)

        html = s.Open(Gallery)
        s.SetField("LastNameFilter", "Brown")
        Assert.Equal({"Brown"}, SiteSession.Cells(s.Click("FilterButton"), "LastName").FindAll(Function(n) n <> ""))
        s.SetField("LastNameFilter", "--ANY--")
        s.SetField("OrderSort", "LastName Asc")
        html = s.Click("OrderSort")
        ' Ascending by last name must keep Brown, Jones and Smith in that order among the seeded
        ' rows.
        Assert.Equal({"Brown", "Jones", "Smith"}, SiteSession.Cells(html, "LastName").FindAll(Function(n) n = "Brown" OrElse n = "Jones" OrElse n = "Smith"))
        ' A page is a row of three; the next page is added below the first.
        s.SetField("Pagination$_PageSize", "1")
        Assert.Equal(3, SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "LastName").FindAll(Function(n) n <> "").Count)
        Assert.True(SiteSession.Cells(s.Click("Pagination$_NextPage"), "LastName").FindAll(Function(n) n <> "").Count > 3)
        ' The pictured application is removed by its unique last name.
        Sql("DELETE FROM Applications WHERE LastName = @p0", name)
    End Sub

    <Fact>
    Public Sub Applications_AddEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        Dim name = Unique("Quinn")
        s.Open(GroupBy)
        ' NewButton's page is reached as a pop-up, and its HTML must carry the "Add Application"
        ' heading before its fields are filled.
        Assert.Contains("Add Application", s.ClickPopup("NewButton"))
        s.SetField("FirstName", "Ann")
        s.SetField("LastName", name)
        s.SetField("City", "Salem")
        s.SetField("State", "OR")
        ' AddButton and AddButton1 each add a child row, one for education and one for employment,
        ' before a single SaveButton. The Show page checks below confirm that this one save stored
        ' the application together with both children.
        s.SetField("JobOpeningID", "1")
        s.Click("AddButton")
        s.SetField("SchoolName", "Lake College")
        s.Click("AddButton1")
        s.SetField("EmployerName", "Lake Mills")
        s.Click("SaveButton")

        Dim html = Search(s, GroupBy, name)
        Assert.Equal({"Ann " & name}, SiteSession.Cells(html, "FirstName"))
        s.Click(SiteSession.RowButton(html, "EditRowButton", "FirstName", "Ann " & name))
        ' The Show page URL is built from the Edit URL by swapping the page name, which keeps the
        ' record's query string.
        Dim showUrl = s.Url.Replace("Edit-Applications", "Show-Applications")
        s.SetField("City", "Eugene")
        s.Click("SaveButton")
        html = s.Open(showUrl)
        Assert.Equal({"Eugene"}, SiteSession.Cells(html, "City"))
        Assert.Equal({"Lake College"}, SiteSession.Cells(html, "SchoolName"))
        Assert.Equal({"Lake Mills"}, SiteSession.Cells(html, "EmployerName"))

        ' The database keeps an application that still has education or employment rows.
        Sql("DELETE FROM Education WHERE SchoolName = 'Lake College'; DELETE FROM EmploymentHistory WHERE EmployerName = 'Lake Mills'")
        ' With its children gone, the delete succeeds, and a fresh search by the unique last name
        ' finds nothing.
        s.Click(SiteSession.RowButton(Search(s, GroupBy, name), "DeleteRowButton", "FirstName", "Ann " & name))
        Assert.Empty(SiteSession.Cells(Search(s, GroupBy, name), "FirstName"))
    End Sub

    <Fact>
    Public Sub ShowApplication_AddsEditsAndDeletesItsEducationAndEmployment()
        Dim s = SiteSession.SignedIn()
        Dim name = Unique("Rhodes")
        Sql("INSERT INTO Applications (FirstName, LastName) VALUES ('Rae', @p0)", name)
        ' The application is opened through its Edit button only to learn the record's URL, which
        ' is then turned into its Show URL.
        s.Click(SiteSession.RowButton(Search(s, GroupBy, name), "EditRowButton", "FirstName", "Rae " & name))
        Dim showUrl = s.Url.Replace("Edit-Applications", "Show-Applications")

        ' New opens the Add page for this application.
        s.Open(showUrl)
        ' NewButton adds education and NewButton1 adds employment. The Show page is reopened
        ' before each one, because saving leaves the browser on the Add page.
        s.ClickPopup("NewButton")
        s.SetField("SchoolName", "Hill School")
        s.Click("SaveButton")
        s.Open(showUrl)
        s.ClickPopup("NewButton1")
        s.SetField("EmployerName", "Hill Works")
        s.Click("SaveButton")
        Dim html = s.Open(showUrl)
        Assert.Equal({"Hill School"}, SiteSession.Cells(html, "SchoolName"))
        Assert.Equal({"Hill Works"}, SiteSession.Cells(html, "EmployerName"))

        ' Buttons of the employment table carry the suffix 1 (EditRowButton1, DeleteRowButton1),
        ' which sets them apart from the education table's buttons on the same page.
        s.Click(SiteSession.RowButton(html, "EditRowButton1", "EmployerName", "Hill Works"))
        Assert.Contains("Edit-EmploymentHistory.aspx", s.Url)
        s.SetField("JobTitle", "Foreman")
        s.Click("SaveButton")
        html = s.Open(showUrl)
        Assert.Equal({"Foreman"}, SiteSession.Cells(html, "JobTitle"))
        ' Each delete returns the refreshed Show page, and that HTML is used to find the next
        ' row's button.
        html = s.Click(SiteSession.RowButton(html, "DeleteRowButton", "SchoolName", "Hill School"))
        Assert.Empty(SiteSession.Cells(html, "SchoolName"))
        html = s.Click(SiteSession.RowButton(html, "DeleteRowButton1", "EmployerName", "Hill Works"))
        Assert.Empty(SiteSession.Cells(html, "EmployerName"))
        Sql("DELETE FROM Applications WHERE LastName = @p0", name)
    End Sub

    <Fact>
    Public Sub EducationTable_AddsEditsAndDeletes()
        Dim s = SiteSession.SignedIn()
        Dim school = Unique("Academy")
        s.Open(EducationList)
        s.ClickPopup("NewButton")
        ' ApplicationID 3 belongs to Peter Brown. The list shows it as "Brown, Peter", with the
        ' last name first.
        s.SetField("ApplicationID", "3")
        s.SetField("SchoolName", school)
        s.SetField("AttendedFrom", "09/01/2020")
        s.Click("SaveButton")
        Dim html = Search(s, EducationList, school)
        Assert.Equal({"Brown, Peter"}, SiteSession.Cells(html, "ApplicationID"))

        ' The edit button's page is reached as a pop-up and must be Edit-Education. The fields set
        ' next belong to that page.
        Assert.Contains("Edit-Education.aspx", s.ClickPopup(SiteSession.RowButton(html, "EditRowButton", "SchoolName", school)))
        s.SetField("Major", "History")
        s.Click("SaveButton")
        html = Search(s, EducationList, school)
        Assert.Equal({"History"}, SiteSession.Cells(html, "Major"))
        s.Click(SiteSession.RowButton(html, "DeleteRowButton", "SchoolName", school))
        Assert.Empty(SiteSession.Cells(Search(s, EducationList, school), "SchoolName"))
    End Sub

    <Fact>
    Public Sub EmploymentTable_AddsEditsAndDeletes()
        Dim s = SiteSession.SignedIn()
        Dim employer = Unique("Foundry")
        s.Open(EmploymentList)
        s.ClickPopup("NewButton")
        ' ApplicantID 2 belongs to Mary Jones, listed as "Jones, Mary".
        s.SetField("ApplicantID", "2")
        s.SetField("EmployerName", employer)
        s.SetField("DateStarted", "03/01/2021")
        s.Click("SaveButton")
        Dim html = Search(s, EmploymentList, employer)
        Assert.Equal({"Jones, Mary"}, SiteSession.Cells(html, "ApplicantID"))

        Assert.Contains("Edit-EmploymentHistory.aspx", s.ClickPopup(SiteSession.RowButton(html, "EditRowButton", "EmployerName", employer)))
        s.SetField("JobTitle", "Caster")
        s.Click("SaveButton")
        html = Search(s, EmploymentList, employer)
        Assert.Equal({"Caster"}, SiteSession.Cells(html, "JobTitle"))
        s.Click(SiteSession.RowButton(html, "DeleteRowButton", "EmployerName", employer))
        Assert.Empty(SiteSession.Cells(Search(s, EmploymentList, employer), "EmployerName"))
    End Sub

    <Fact>
    Public Sub QuickSelectors_ListSearchAndHandBackThePick()
        Dim s = SiteSession.SignedIn()
        ' The applicant field of the Add page opens the Applications selector with its own field as Target.
        Dim opener = Regex.Match(WebUtility.HtmlDecode(s.Open("EmploymentHistory/Add-EmploymentHistory.aspx")), "id=""(\w*ApplicantID)"" onClick=""initializePopupPage\(this, '([^']*)'")
        ' In the decoded HTML, group 1 of the match is the id of the field ending in ApplicantID,
        ' and group 2 is the selector URL that the field passes to initializePopupPage.
        Assert.True(opener.Success, "The applicant field opens no selector")
        ' No page opens the other two; they are opened as a field would open them.
        For Each c In {({opener.Groups(2).Value, opener.Groups(1).Value, "Jones", "2", "Jones, Mary"}),
                       ({"Education/Education-QuickSelector.aspx?Target=SchoolField&IndexField=ID&Formula=SchoolName", "SchoolField", "City", "2", "City College"}),
                       ({"EmploymentHistory/EmploymentHistory-QuickSelector.aspx?Target=EmployerField&IndexField=ID&Formula=EmployerName", "EmployerField", "North", "2", "Northwind Traders"})}
            ' The expected item must be listed before the search and must be the only item after
            ' it.
            Assert.Contains(c(4), SiteSession.Cells(s.Open(c(0)), "QuickSelectorItem"))
            s.SetField("Search", c(2))
            Dim html = WebUtility.HtmlDecode(s.Click("SearchButton"))
            Assert.Equal({c(4)}, SiteSession.Cells(html, "QuickSelectorItem"))
            ' A click on the row picks it into the selection list, which names the opener's field, and commits it.
            Dim list = Regex.Match(html, "<select name=""[^""]*"" size=""1"" id=""(\w*QSSelection)"" [^>]*data-target=""" & c(1) & """")
            Assert.True(list.Success, "The selection list does not name the opener's field " & c(1))
            ' The row's onclick passes the list's id, the record ID and the display text, then
            ' calls CommitSelection at once, so a single click both picks and commits.
            Assert.Contains("<tr onclick=""selectorMultiSelectRowClick(this, '" & list.Groups(1).Value & "', '" & c(3) & "', '" & c(4) & "', '');CommitSelection();"">", html)
        Next
    End Sub

    <Fact>
    Public Sub AddEmployment_WithADateThatIsNoDateIsRefused()
        Dim s = SiteSession.SignedIn()
        Dim employer = Unique("Undated")
        s.Open("EmploymentHistory/Add-EmploymentHistory.aspx")
        s.SetField("ApplicantID", "1")
        s.SetField("EmployerName", employer)
        s.SetField("DateStarted", "no date")
        ' The refused save stays on the Add page, and a search then shows that no row was stored
        ' under this employer.
        Assert.Contains("Please enter a valid date.", s.Click("SaveButton"))
        Assert.Contains("Add-EmploymentHistory.aspx", s.Url)
        Assert.Empty(SiteSession.Cells(Search(s, EmploymentList, employer), "EmployerName"))
    End Sub

End Class
