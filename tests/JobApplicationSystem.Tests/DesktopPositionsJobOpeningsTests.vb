Imports System.Net
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Xunit

' The desktop pages of Positions and JobOpenings (on the desktop master page and page class), driven through the running site.
Public Class DesktopPositionsJobOpeningsTests

    ''' <summary>
    ''' Page addresses relative to the site root that the session opens. The JobOpenings value is
    ''' also the base of the page-method address
    ''' "JobOpenings/Group-By-JobOpenings-Table.aspx/GetRecordFieldValue" used below.
    ''' </summary>
    Private Const Positions As String = "Positions/Group-By-Positions-Table.aspx"
    Private Const JobOpenings As String = "JobOpenings/Group-By-JobOpenings-Table.aspx"

    ' The name of the button (EditRowButton, DeleteRowButton, ExpandRowButton, SelectRow1) of the row whose cell or link shows text.
    Private Shared Function RowButton(html As String, button As String, text As String) As String
        ' Captures a name attribute ending in "$" plus the button. It then scans lazily forward,
        ' without crossing "</tr>", to a td or link whose whole inner text is the escaped text.
        ' The button must therefore come before the text in the same row. Singleline lets "."
        ' cross line breaks inside the row. Only the first match counts, so when two rows show the
        ' same text, the earlier row's button is returned.
        Dim m = Regex.Match(html, "name=""([^""]*\$" & button & ")""(?:(?!</tr>).)*?>" & Regex.Escape(text) & "</(?:td|a)>", RegexOptions.Singleline)
        ' A missing row fails the test here and names the text and button, rather than handing an
        ' empty name to Click.
        Assert.True(m.Success, text & " has no " & button)
        Return m.Groups(1).Value
    End Function

    ' The texts of the links (LinkButtons) whose ID ends with id.
    Private Shared Function Links(html As String, id As String) As List(Of String)
        ' The ID must end in "_" plus id, optionally followed by "_" and digits. So
        ' "x_JobPosition" and "x_JobPosition_3" both match, but "x_JobPositionX" does not. The
        ' inner text is HTML-decoded, so "&amp;" compares as "&". Results keep page order. Without
        ' Singleline, ".*?" stops at the first "</a>" on the same line.
        Return Regex.Matches(html, "<a id=""[^""]*_" & id & "(?:_\d+)?""[^>]*>(.*?)</a>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub GroupByPositions_ListsSearchesFiltersSortsPagesAndExpands()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(Positions)
        ' Seeded titles in the page's default order; rows added later by other tests come after
        ' these three.
        Assert.Equal({"Software Developer", "Account Manager", "Accountant"}, SiteSession.Cells(html, "Title").GetRange(0, 3))
        ' The first position opens with the departments it has openings in; the others open with the expand button.
        Assert.Contains("Engineering", SiteSession.Cells(html, "Name"))
        ' The page returned by the expand click now also holds the Name cells of that row's
        ' departments.
        Assert.Contains("Sales", SiteSession.Cells(s.Click(RowButton(html, "ExpandRowButton", "Account Manager")), "Name"))

        ' "Acc" matches two seeded titles and excludes the third.
        s.SetField("SearchText", "Acc")
        Assert.Equal({"Account Manager", "Accountant"}, SiteSession.Cells(s.Click("SearchButton"), "Title"))
        ' The search box is cleared so that the filter alone narrows the list.
        s.SetField("SearchText", "")
        s.SetField("TitleFilter", "Accountant")
        Assert.Equal({"Accountant"}, SiteSession.Cells(s.Click("FilterButton"), "Title"))
        ' "--ANY--" resets the title filter before sorting, so the sort sees every row.
        s.SetField("TitleFilter", "--ANY--")
        s.SetField("OrderSort", "Title Desc")
        ' Kept for the paging checks, which compare pages against this sorted order.
        Dim titles = SiteSession.Cells(s.Click("OrderSort"), "Title")
        ' FindAll keeps only the three seeded titles, in listed order, so rows from other tests do
        ' not matter. In descending order "Accountant" precedes "Account Manager": both start
        ' "Account", then 'a' (0x61) outranks ' ' (0x20).
        Assert.Equal({"Software Developer", "Accountant", "Account Manager"}, titles.FindAll(Function(t) t = "Software Developer" OrElse t = "Accountant" OrElse t = "Account Manager"))

        ' With two rows per page, the first page must be exactly the first two sorted titles.
        s.SetField("Pagination$_PageSize", "2")
        Assert.Equal(titles.GetRange(0, 2), SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "Title"))
        ' The next page must no longer show the top sorted title.
        Assert.DoesNotContain(titles(0), SiteSession.Cells(s.Click("Pagination$_NextPage"), "Title"))
    End Sub

    <Fact>
    Public Sub GroupByPositions_ExcelHoldsTheListedRows()
        Dim s = SiteSession.SignedIn()
        s.Open(Positions)
        s.SetField("SearchText", "Acc")
        s.Click("SearchButton")
        ' The Excel click returns the file body as text, so its rows can be searched as strings.
        Dim file = s.Click("ExcelButton")
        Assert.Contains("Account Manager", file)
        Assert.DoesNotContain("Software Developer", file)
    End Sub

    <Fact>
    Public Sub GroupByPositions_MoreThanTenThousandRowsExportAsCsv()
        ' Works on the site's SQLite file directly, without going through the pages.
        Using db As New SqliteConnection("Data Source=" & SiteSession.DatabaseFile & ";Version=3")
            db.Open()
            ' Each statement runs in its own command and returns no rows.
            Dim run = Sub(sql As String)
                          Using cmd = db.CreateCommand()
                              cmd.CommandText = sql
                              cmd.ExecuteNonQuery()
                          End Using
                      End Sub
            ' The recursive CTE counts i from 1 to 10001, inserting 10001 positions titled "Bulk
            ' 1" to "Bulk 10001". That is one more than ten thousand, which pushes the export over
            ' to CSV.
            run("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 10001) INSERT INTO [Positions] ([Title]) SELECT 'Bulk ' || i FROM n")
            ' Finally removes the bulk rows even when an assertion fails, so other tests' lists
            ' stay small.
            Try
                Dim s = SiteSession.SignedIn()
                s.Open(Positions)
                s.SetField("SearchText", "Bulk")
                s.Click("SearchButton")
                Dim file = s.Click("ExcelButton")
                ' Either the content type or the address may carry "csv". Joining the two lets one
                ' check cover both, case-insensitively.
                Assert.Contains("csv", s.ContentType & s.Url, StringComparison.OrdinalIgnoreCase)
                ' The last inserted row must be present, quoted, so the export is not cut short.
                Assert.Contains("""Bulk 10001""", file)
                ' Lines are counted by splitting on LF and dropping empty entries. More than 10000
                ' means the bulk rows all arrived.
                Assert.True(file.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length > 10000, "The CSV file lacks rows")
                ' The file must not have a page's HTML appended after the data.
                Assert.DoesNotContain("<html", file)
            Finally
                ' The pattern needs the space after "Bulk", so only the inserted titles are
                ' deleted.
                run("DELETE FROM [Positions] WHERE [Title] LIKE 'Bulk %'")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Positions_NewWithAnOpeningEditTickShowAndDelete()
        Dim s = SiteSession.SignedIn()
        ' Six hex characters of a new GUID make the title unique per run, so leftovers and other
        ' tests cannot clash with it.
        Dim title = "Auditor " & Guid.NewGuid().ToString("N").Substring(0, 6)
        s.Open(Positions)
        ' After a pop-up click, the session continues on the pop-up's page, as the Add page
        ' address shows.
        s.ClickPopup("NewButton")
        Assert.Contains("Add-Positions.aspx", s.Url)
        s.SetField("Title", title)
        ' The Add page's job openings table: one new opening in Finance.
        s.Click("AddButton")
        ' AddButton gave the Add page an empty opening row, whose fields are set here.
        s.SetField("OpenDate", "05/01/2031")
        ' Department key 3 is the one later listed as Finance.
        s.SetField("DepartmentID", "3")
        s.Click("SaveButton")
        Dim html = s.Open(Positions)
        Assert.Contains(title, SiteSession.Cells(html, "Title"))
        Assert.Contains("Finance", SiteSession.Cells(s.Click(RowButton(html, "ExpandRowButton", title)), "Name"))

        ' The list is reopened so the row buttons reflect the new position.
        s.Click(RowButton(s.Open(Positions), "EditRowButton", title))
        Assert.Contains("Edit-Positions.aspx", s.Url)
        ' The Show page takes the same query string as the Edit page, so only the page name
        ' changes.
        Dim showUrl = s.Url.Replace("Edit-Positions", "Show-Positions")
        ' Ticking Sales adds a second department to the Finance one saved on the Add page.
        s.TickRow("DepartmentsTableControl", "Name", "Sales", True, "SaveButton1")
        s.SetField("Title", title & " II")
        s.Click("SaveButton")
        html = s.Open(showUrl)
        Assert.Equal({title & " II"}, SiteSession.Cells(html, "Title"))
        ' Sorted alphabetically so that the order the page lists departments in does not matter.
        Assert.Equal({"Finance", "Sales"}, SiteSession.Cells(html, "Name").OrderBy(Function(n) n))

        ' Its openings hold the position: unticked on the Edit page, it can be deleted.
        s.Open(showUrl.Replace("Show-Positions", "Edit-Positions"))
        ' Both departments are unticked; leaving either would keep the position referenced and
        ' block the delete below.
        s.TickRow("DepartmentsTableControl", "Name", "Sales", False, "SaveButton1")
        s.TickRow("DepartmentsTableControl", "Name", "Finance", False, "SaveButton1")
        ' The delete click returns the refreshed list.
        html = s.Click(RowButton(s.Open(Positions), "DeleteRowButton", title & " II"))
        Assert.DoesNotContain(title & " II", SiteSession.Cells(html, "Title"))
    End Sub

    <Fact>
    Public Sub GroupByJobOpenings_ListsSearchesFiltersSortsPagesAndExpands()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(JobOpenings)
        ' Positions are links in this list, so they are read with Links rather than as cells.
        Assert.Equal({"Software Developer", "Account Manager", "Accountant"}, Links(html, "JobPosition").GetRange(0, 3))
        ' The first opening opens with its applications; the others open with the expand button.
        Assert.Contains("Smith", SiteSession.Cells(html, "LastName"))
        Assert.Contains("Jones", SiteSession.Cells(s.Click(RowButton(html, "ExpandRowButton", "Account Manager")), "LastName"))

        s.SetField("SearchText", "Sales")
        ' Distinct collapses many Sales openings into one value, so the check passes only if every
        ' department link is Sales.
        Assert.Equal({"Sales"}, Links(s.Click("SearchButton"), "DepartmentID").Distinct())
        s.SetField("SearchText", "")
        s.SetField("DepartmentIDFilter", "3")
        ' Filter key 3 must show only Finance, which matches the key used on the Positions Add
        ' page.
        Assert.Equal({"Finance"}, Links(s.Click("FilterButton"), "DepartmentID").Distinct())
        s.SetField("DepartmentIDFilter", "--ANY--")
        ' This date range leaves exactly one opening.
        s.SetField("OpenDateFromFilter", "11/10/2026")
        s.SetField("OpenDateToFilter", "11/30/2026")
        Assert.Equal({"Account Manager"}, Links(s.Click("FilterButton"), "JobPosition"))
        ' Both dates are cleared so that the sort below covers every row.
        s.SetField("OpenDateFromFilter", "")
        s.SetField("OpenDateToFilter", "")
        s.SetField("OrderSort", "OpenDate Desc")
        Dim dates = SiteSession.Cells(s.Click("OrderSort"), "OpenDate")
        ' Dates are parsed month first (en-US), and empty cells count as MinValue, so they belong
        ' last. OrderByDescending is stable, so equal dates keep page order. The check passes only
        ' if the page is already in that order.
        Assert.Equal(dates.OrderByDescending(Function(d) If(d = "", DateTime.MinValue, DateTime.Parse(d, Globalization.CultureInfo.GetCultureInfo("en-US")))), dates)

        s.SetField("Pagination$_PageSize", "2")
        ' The first page holds the first two sorted dates, and the next page holds the third and
        ' fourth.
        Assert.Equal(dates.GetRange(0, 2), SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "OpenDate"))
        Assert.Equal(dates.Skip(2).Take(2), SiteSession.Cells(s.Click("Pagination$_NextPage"), "OpenDate"))
    End Sub

    <Fact>
    Public Sub GroupByJobOpenings_ExcelHoldsTheListedRows()
        Dim s = SiteSession.SignedIn()
        s.Open(JobOpenings)
        ' Key 3 is Finance, as in the list test above.
        s.SetField("DepartmentIDFilter", "3")
        s.Click("FilterButton")
        Dim file = s.Click("ExcelButton")
        ' The Finance opening's description must be exported, and a description from outside the
        ' filter must be absent.
        Assert.Contains("Keep the books", file)
        Assert.DoesNotContain("Look after our key customer accounts", file)
    End Sub

    <Fact>
    Public Sub GroupByJobOpenings_ShortenedDescriptionHoverAsksThePageForTheWholeText()
        ' The length is 7 + 32 GUID characters + 12 × 31 + 9 = 420 characters, well over the 300
        ' the list shows. The GUID keeps the text unique.
        Dim description = "Duties " & Guid.NewGuid().ToString("N") & String.Concat(Enumerable.Repeat(" Plan the work and see it done.", 12)) & " The end."
        Using db As New SqliteConnection("Data Source=" & SiteSession.DatabaseFile & ";Version=3"), cmd = db.CreateCommand()
            db.Open()
            ' The date matches the filter value set below, so the filtered list includes this row.
            cmd.CommandText = "INSERT INTO [JobOpenings] ([JobPosition], [OpenDate], [Description], [DepartmentID]) VALUES (1, '2099-06-01 00:00:00', @description, 1)"
            ' A parameter carries the text unchanged into the insert.
            cmd.Parameters.AddWithValue("@description", description)
            cmd.ExecuteNonQuery()
        End Using
        Dim s = SiteSession.SignedIn()
        s.Open(JobOpenings)
        s.SetField("OpenDateFromFilter", "06/01/2099")
        ' The list shows the first 300 characters; their mouse-over calls PageMethods.GetRecordFieldValue(table, record,
        ' column, field, title, close text, ...) of the page.
        Dim html = WebUtility.HtmlDecode(s.Click("FilterButton"))
        ' The whole description must not appear in the page; only its shortened form should.
        Assert.DoesNotContain(description, html)
        ' Matches six repetitions of \"value\", each optionally followed by a comma and space,
        ' with quotes backslash-escaped in the decoded script. A value may not contain a
        ' backslash.
        Dim args = Regex.Match(html, "PageMethods\.GetRecordFieldValue\((?:\\""([^\\]*)\\"", ?){6}")
        Assert.True(args.Success, "The description asks for no preview")
        ' Captures holds all six repetitions in order, whereas Group.Value would give only the
        ' last one.
        Dim a = args.Groups(1).Captures
        ' In String.Format, doubled braces become literal braces. The six captured arguments fill
        ' the JSON body, and the remaining fields are fixed.
        Dim query = String.Format("{{""tableName"":""{0}"",""recordID"":""{1}"",""columnName"":""{2}"",""fieldName"":""{3}"",""title"":""{4}"",""closeBtnText"":""{5}"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}}", a(0), a(1), a(2), a(3), a(4), a(5))
        Dim answer = s.CallPageMethod(JobOpenings & "/GetRecordFieldValue", query)
        ' The ASP.NET AJAX reply wraps the result in "d". Its array must start with the title, the
        ' close text, then the full description.
        Assert.StartsWith("{""d"":[""Description"",""Close"",""" & description & """", answer)
        ' A caller that is not signed in is refused, here and on the sign-in page, which anyone may open.
        For Each page In {JobOpenings, "Security/SignInMobile.aspx"}
            ' A fresh SiteSession has never signed in, so its call must raise
            ' InvalidOperationException.
            Dim refused = Assert.Throws(Of InvalidOperationException)(Function() New SiteSession().CallPageMethod(page & "/GetRecordFieldValue", query))
            ' The refusal is a 500 status, and its message must not reveal the description.
            Assert.StartsWith("500 ", refused.Message)
            Assert.DoesNotContain(description, refused.Message)
        Next
    End Sub

    <Fact>
    Public Sub JobOpenings_NewEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        ' A unique description lets the row be found by its text in later steps.
        Dim description = "Opening " & Guid.NewGuid().ToString("N").Substring(0, 6)
        s.Open(JobOpenings)
        s.ClickPopup("NewButton")
        Assert.Contains("Add-JobOpenings.aspx", s.Url)
        ' The position and department lists are filled by their quick selectors, which the fields open.
        Dim html = WebUtility.HtmlDecode(s.Html)
        ' Dots are escaped in the pattern, so the selector address must match literally, including
        ' the "../" path.
        Assert.Matches("id=""\w*JobPosition"" onClick=""initializePopupPage\(this, '\.\./Positions/Positions-QuickSelector\.aspx\?Target=", html)
        Assert.Matches("id=""\w*DepartmentID"" onClick=""initializePopupPage\(this, '\.\./Departments/Departments-QuickSelector\.aspx\?Target=", html)
        ' Position key 3 and department key 2 are the initial values. The edit below changes the
        ' department to 1.
        s.SetField("JobPosition", "3")
        s.SetField("DepartmentID", "2")
        s.SetField("OpenDate", "06/01/2031")
        s.SetField("Description", description)
        s.Click("SaveButton")
        html = s.Open(JobOpenings)
        Assert.Contains(description, SiteSession.Cells(html, "Description"))

        ' The list returned by the save is used to find the row's Edit button.
        s.Click(RowButton(html, "EditRowButton", description))
        Assert.Contains("Edit-JobOpenings.aspx", s.Url)
        Dim showUrl = s.Url.Replace("Edit-JobOpenings", "Show-JobOpenings")
        s.SetField("DepartmentID", "1")
        s.Click("SaveButton")
        html = s.Open(showUrl)
        ' Position 3 shows as Accountant and department 1 as Engineering, both as links.
        Assert.Equal({"Accountant"}, Links(html, "JobPosition"))
        Assert.Equal({"Engineering"}, Links(html, "DepartmentID"))
        ' The position's link reaches its Show page.
        Assert.Equal({"Accountant"}, SiteSession.Cells(s.Click("JobPosition"), "Title"))
        Assert.Contains("Show-Positions.aspx", s.Url)

        ' The delete click returns the list, which must no longer hold the description.
        html = s.Click(RowButton(s.Open(JobOpenings), "DeleteRowButton", description))
        Assert.DoesNotContain(description, SiteSession.Cells(html, "Description"))
    End Sub

    <Fact>
    Public Sub JobOpenings_EditSavedAfterOpeningThePositionsQuickSelectorGoesBackToTheList()
        Dim s = SiteSession.SignedIn()
        s.Click(RowButton(s.Open(JobOpenings), "EditRowButton", "Account Manager"))
        ' The position field opens its quick selector in a pop-up window before the Edit page is saved.
        Dim selector = Regex.Match(WebUtility.HtmlDecode(s.Html), "id=""\w*JobPosition"" onClick=""initializePopupPage\(this, '([^']*)'").Groups(1).Value
        ' The selector opens as a pop-up and lists positions. Save afterwards must still return to
        ' the list rather than stay in the pop-up.
        Assert.Contains("Accountant", SiteSession.Cells(s.OpenPopup(selector), "QuickSelectorItem"))
        s.Click("SaveButton")
        Assert.Contains("JobOpenings/Group-By-JobOpenings-Table.aspx", s.Url)
    End Sub

    ' The selection list of a quick selector page names the opener's field, and the row showing text commits its key.
    Private Shared Sub AssertRowCommits(html As String, target As String, key As String, text As String)
        ' Finds the one-line select whose id ends "QSSelection" and whose data-target is exactly
        ' the opener's field. The target goes into the pattern unescaped, so it must hold no regex
        ' metacharacters.
        Dim list = Regex.Match(html, "<select name=""[^""]*"" size=""1"" id=""(\w*QSSelection)"" [^>]*data-target=""" & target & """")
        Assert.True(list.Success, "The selection list does not name the opener's field")
        ' The onclick passes the select's id, the key, the text and an empty fourth argument, then
        ' calls CommitSelection, so one click both picks and commits.
        Assert.Contains("<tr onclick=""selectorMultiSelectRowClick(this, '" & list.Groups(1).Value & "', '" & key & "', '" & text & "', '');CommitSelection();"">", html)
    End Sub

    <Fact>
    Public Sub PositionsQuickSelector_ListsSearchesAndHandsThePickBackToItsOpener()
        Dim s = SiteSession.SignedIn()
        ' A job opening's position field opens the selector with its own field as Target.
        s.Open(JobOpenings)
        s.ClickPopup("NewButton")
        ' Group 1 is the opener's field id, and group 2 is the selector address.
        Dim opener = Regex.Match(WebUtility.HtmlDecode(s.Html), "id=""(\w*JobPosition)"" onClick=""initializePopupPage\(this, '([^']*)'")
        ' Replacing "../" turns the page-relative "../Positions/…" into the root path
        ' "/Positions/…".
        Dim html = s.Open(opener.Groups(2).Value.Replace("../", "/"))
        Dim sample = {"Account Manager", "Accountant", "Software Developer"}
        ' FindAll keeps the sample titles in list order, so extra positions from other tests do
        ' not matter.
        Assert.Equal(sample, SiteSession.Cells(html, "QuickSelectorItem").FindAll(Function(t) sample.Contains(t)))
        s.SetField("Search", "Acc")
        html = WebUtility.HtmlDecode(s.Click("SearchButton"))
        Assert.Equal({"Account Manager", "Accountant"}, SiteSession.Cells(html, "QuickSelectorItem"))
        ' Accountant commits key 3, the same key the New test saves for it.
        AssertRowCommits(html, opener.Groups(1).Value, "3", "Accountant")
    End Sub

    <Fact>
    Public Sub JobOpeningsQuickSelector_ListsSearchesAndHandsThePickBackToItsOpener()
        ' Opened as an application's job opening field opens it (key and display column ID); plain parameters pass as they are.
        Dim s = SiteSession.SignedIn()
        ' Target names the opener's field, and DFKA and IndexField name ID as both key and display
        ' column.
        Dim html = s.Open("JobOpenings/JobOpenings-QuickSelector.aspx?Target=JobOpeningID&DFKA=ID&IndexField=ID&Mode=FieldValueSingleSelection")
        ' With ID as the display column, the items are the keys themselves.
        Assert.Equal({"1", "2", "3"}, SiteSession.Cells(html, "QuickSelectorItem").GetRange(0, 3))
        s.SetField("Search", "2")
        html = WebUtility.HtmlDecode(s.Click("SearchButton"))
        Assert.Contains("2", SiteSession.Cells(html, "QuickSelectorItem"))
        ' Searching "2" keeps 2 and drops 1.
        Assert.DoesNotContain("1", SiteSession.Cells(html, "QuickSelectorItem"))
        ' Key and text are both "2" because ID is both the key and the displayed column.
        AssertRowCommits(html, "JobOpeningID", "2", "2")
    End Sub

    <Fact>
    Public Sub JobOpenings_AddWithAnOpenDateThatIsNoDateIsRefused()
        Dim s = SiteSession.SignedIn()
        Dim description = "Undated " & Guid.NewGuid().ToString("N").Substring(0, 6)
        s.Open(JobOpenings)
        s.ClickPopup("NewButton")
        s.SetField("JobPosition", "1")
        ' Text that cannot be parsed as a date.
        s.SetField("OpenDate", "next spring")
        s.SetField("Description", description)
        ' Save returns the same page with an alert script rather than moving on.
        Assert.Contains("alert(""Please enter a valid date."")", s.Click("SaveButton"))
        Assert.Contains("Add-JobOpenings.aspx", s.Url)
        ' The list must not hold the description, so the refused record was not saved.
        Assert.DoesNotContain(description, SiteSession.Cells(s.Open(JobOpenings), "Description"))
    End Sub

    <Fact>
    Public Sub JobOpeningApplications_AddedOnEditListedOnShowAndDeletedFromTheirRow()
        Dim s = SiteSession.SignedIn()
        ' A unique first name marks the added application.
        Dim name = "Temp" & Guid.NewGuid().ToString("N").Substring(0, 6)
        s.Click(RowButton(s.Open(JobOpenings), "EditRowButton", "Account Manager"))
        Dim showUrl = s.Url.Replace("Edit-JobOpenings", "Show-JobOpenings")
        ' AddButton gives the Edit page's applications table a new empty row.
        s.Click("AddButton")
        ' The new row is the one whose first name is empty.
        Dim field = Regex.Match(s.Html, "<input(?![^>]*value=)[^>]*name=""([^""]*\$FirstName)""").Groups(1).Value
        s.SetField(field, name)
        s.Click("SaveButton")

        Dim html = s.Open(showUrl)
        ' The seeded application stays alongside the added one.
        Assert.Contains("Mary", SiteSession.Cells(html, "FirstName"))
        Assert.Contains(name, SiteSession.Cells(html, "FirstName"))
        ' The row's Edit button reaches the application's Edit page (a failing page reports its address).
        Dim reached As String
        Try
            ' The click may fail on the target page, so either the address or the exception
            ' message lands in reached.
            s.Click(RowButton(html, "EditRowButton", name))
            reached = s.Url
        Catch ex As InvalidOperationException
            reached = ex.Message
        End Try
        Assert.Contains("Applications/Edit-Applications.aspx?Applications=", reached)
        ' The Show page is reopened so the row buttons include the added row.
        html = s.Click(RowButton(s.Open(showUrl), "DeleteRowButton", name))
        Assert.DoesNotContain(name, SiteSession.Cells(html, "FirstName"))
        ' Only the added row goes; the seeded one remains.
        Assert.Contains("Mary", SiteSession.Cells(html, "FirstName"))
    End Sub

End Class
