Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Xunit

' The mobile pages of Departments, Positions and JobOpenings, driven through the running site.
Public Class DepartmentsPositionsJobOpeningsTests

    ' Opens a list page and shows the row that holds text.
    Private Shared Function ShowRow(s As SiteSession, listPath As String, text As String) As String
        ' Drives the mobile pages of Departments, Positions and JobOpenings through a signed-in
        ' SiteSession: listing, paging, searching, showing, adding, editing and deleting, plus a
        ' department photo served by the shared export page, the job openings' type-ahead page
        ' method and the refusal of an opening without a position. ShowRow picks a row by text
        ' straight from a list page's HTML, without the search box, and Unique gives names that
        ' don't collide across runs. AddDepartmentWithPhoto writes to the site's SQLite file
        ' through its own connection, so the record exists before the pages are opened. Tests
        ' build on one another within a method: the page each click acts on is the one the
        ' previous call left.
        Dim m = Regex.Match(s.Open(listPath), "<tr>(?:(?!</tr>).)*?" & Regex.Escape(text) & "(?:(?!</tr>).)*?name=""([^""]*ViewRowButton)""", RegexOptions.Singleline)
        ' The failure message names both the missing text and the page searched.
        Assert.True(m.Success, text & " is not in " & listPath)
        Return s.Click(m.Groups(1).Value)
    End Function

    Private Shared Function Unique(prefix As String) As String
        ' A space separates prefix and suffix, e.g. "Legal" gives "Legal 3f9a1c", so a rename that
        ' appends words still contains the original name.
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    <Fact>
    Public Sub Departments_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("Departments/Show-Departments-Table-Mobile.aspx")
        Assert.Contains("Engineering", SiteSession.Cells(html, "Name"))
        Assert.Contains("Sales", SiteSession.Cells(html, "Name"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "Name").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "Name").Count > 2)

        ' Dots alone (a shortened suggestion's ellipses) leave nothing to search for: the whole list.
        s.SetField("SearchText", "......")
        html = s.Click("SearchButton")
        ' A page that fails this way shows the exception's message in the returned HTML rather
        ' than the list.
        Assert.DoesNotContain("Index was outside the bounds of the array.", html)
        Assert.Contains("Engineering", SiteSession.Cells(html, "Name"))
        ' "Fin" must match Finance alone among the department names.
        s.SetField("SearchText", "Fin")
        Assert.Equal({"Finance"}, SiteSession.Cells(s.Click("SearchButton"), "Name"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Finance", html)
        ' The department's show page lists its positions, and Accountant is one of them.
        Assert.Contains("Accountant", SiteSession.Cells(html, "JobPosition"))
    End Sub

    <Fact>
    Public Sub Departments_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Legal"), second = Unique("Marketing")
        For Each name In {first, second}
            s.Open("Departments/Show-Departments-Table-Mobile.aspx")
            s.Click("NewButton")
            s.SetField("Name", name)
            s.Click("SaveButton")
        Next
        Dim names = SiteSession.Cells(s.Open("Departments/Show-Departments-Table-Mobile.aspx"), "Name")
        Assert.Contains(first, names)
        Assert.Contains(second, names)

        ' ShowRow finds the first department by its unique name; the second one, though added, is
        ' not touched again.
        ShowRow(s, "Departments/Show-Departments-Table-Mobile.aspx", first)
        s.Click("EditButton")
        s.SetField("Name", first & " Affairs")
        s.Click("SaveButton")
        ' The renamed department is still found by first, because its new name begins with it.
        Assert.Contains(first & " Affairs", ShowRow(s, "Departments/Show-Departments-Table-Mobile.aspx", first))

        s.Click("DeleteButton")
        ' The delete acts on the show page left by ShowRow on the line above.
        Assert.DoesNotContain(first & " Affairs", SiteSession.Cells(s.Open("Departments/Show-Departments-Table-Mobile.aspx"), "Name"))
    End Sub

    ''' <summary>Adds a department named name whose Photo is a small PNG, and returns the PNG's bytes.</summary>
    Friend Shared Function AddDepartmentWithPhoto(name As String) As Byte()
        ' The bytes are returned so the test can compare them with what the site serves.
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAQAAAAECAIAAAAmkwkpAAAAEElEQVR4nGP4z8AARwzEcQCukw/x0F8jngAAAABJRU5ErkJggg==")
        ' The mobile pages offer no upload: the photo goes into the site's database directly.
        Using conn As New SqliteConnection("Data Source=" & SiteSession.DatabaseFile & ";Version=3"), cmd = conn.CreateCommand()
            conn.Open()
            cmd.CommandText = "INSERT INTO Departments (Name, Photo) VALUES (@name, @photo)"
            cmd.Parameters.AddWithValue("@name", name)
            cmd.Parameters.AddWithValue("@photo", png)
            cmd.ExecuteNonQuery()
        End Using
        Return png
    End Function

    <Fact>
    Public Sub Departments_ShowPhoto()
        Dim s = SiteSession.SignedIn()
        Dim name = Unique("Design")
        Dim png = AddDepartmentWithPhoto(name)
        s.Open("Departments/Show-Departments-Table-Mobile.aspx")
        s.SetField("SearchText", name)
        s.Click("SearchButton")
        ' The image's src is taken from the img whose id ends in "_Photo" on the mobile show page.
        Dim src = Regex.Match(s.Click("ViewRowButton"), "<img id=""[^""]*_Photo"" src=""([^""]*)""").Groups(1).Value
        ' The desktop Show page takes the same record parameter and shows the same image.
        Dim desktopSrc = Regex.Match(s.Open(s.Url.Replace("Show-Departments-Mobile", "Show-Departments")), "<img id=""[^""]*_Photo""[^>]* src=""([^""]*)""").Groups(1).Value
        Assert.Equal(src, desktopSrc)
        Assert.Contains("Shared/ExportFieldValue.aspx?Table=", src)
        ' The image URL itself must answer with the PNG content type and exactly the bytes stored.
        s.Open(src)
        Assert.Equal("image/png", s.ContentType)
        Assert.Equal(png, s.Bytes)
    End Sub

    <Fact>
    Public Sub Positions_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("Positions/Show-Positions-Table-Mobile.aspx")
        Assert.Contains("Software Developer", SiteSession.Cells(html, "Title"))
        Assert.Contains("Account Manager", SiteSession.Cells(html, "Title"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "Title").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "Title").Count > 2)

        s.SetField("SearchText", "Accountant")
        Assert.Equal({"Accountant"}, SiteSession.Cells(s.Click("SearchButton"), "Title"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Accountant", html)
        ' The DepartmentID cell shows the department's name, Finance, rather than its key.
        Assert.Contains("Finance", SiteSession.Cells(html, "DepartmentID"))
    End Sub

    <Fact>
    Public Sub Positions_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Analyst"), second = Unique("Designer")
        For Each title In {first, second}
            s.Open("Positions/Show-Positions-Table-Mobile.aspx")
            s.Click("NewButton")
            s.SetField("Title", title)
            s.Click("SaveButton")
        Next
        Dim titles = SiteSession.Cells(s.Open("Positions/Show-Positions-Table-Mobile.aspx"), "Title")
        Assert.Contains(first, titles)
        Assert.Contains(second, titles)

        ShowRow(s, "Positions/Show-Positions-Table-Mobile.aspx", first)
        s.Click("EditButton")
        s.SetField("Title", first & " Lead")
        s.Click("SaveButton")
        Assert.Contains(first & " Lead", ShowRow(s, "Positions/Show-Positions-Table-Mobile.aspx", first))

        s.Click("DeleteButton")
        Assert.DoesNotContain(first & " Lead", SiteSession.Cells(s.Open("Positions/Show-Positions-Table-Mobile.aspx"), "Title"))
    End Sub

    <Fact>
    Public Sub JobOpenings_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open("JobOpenings/Show-JobOpenings-Table-Mobile.aspx")
        Assert.Contains("Software Developer", SiteSession.Cells(html, "JobPosition"))
        Assert.Contains("Account Manager", SiteSession.Cells(html, "JobPosition"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "JobPosition").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "JobPosition").Count > 2)

        s.SetField("SearchText", "Accountant")
        Assert.Equal({"Accountant"}, SiteSession.Cells(s.Click("SearchButton"), "JobPosition"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Keep the books", html)
        Assert.Contains("Finance", html)
        Assert.Contains("Peter", SiteSession.Cells(html, "FirstName"))
    End Sub

    <Fact>
    Public Sub JobOpenings_TypeAheadSuggestsTextWithRegexCharacters()
        Dim s = SiteSession.SignedIn()
        ' The "+" signs test that the typed text is matched literally, e.g. "C++ Lab" becomes "C++
        ' Lab 3f9a1c".
        Dim department = Unique("C++ Lab"), title = Unique("Senior C++ Engineer")
        s.Open("Departments/Show-Departments-Table-Mobile.aspx")
        s.Click("NewButton")
        s.SetField("Name", department)
        s.Click("SaveButton")
        s.Open("Positions/Show-Positions-Table-Mobile.aspx")
        s.Click("NewButton")
        s.SetField("Title", title)
        s.Click("SaveButton")
        s.Open("JobOpenings/Show-JobOpenings-Table-Mobile.aspx")
        Dim html = s.Click("NewButton")
        ' The new records' keys are not known in advance, so the option values that
        ' UserRoleTests.OptionValue returns for the new title and department name are posted
        ' instead.
        s.SetField("JobPosition", UserRoleTests.OptionValue(html, "JobPosition", title))
        s.SetField("DepartmentID", UserRoleTests.OptionValue(html, "DepartmentID", department))
        s.Click("SaveButton")

        ' The department's name starts with the typed text, and the position's title holds it after a word break.
        Dim answer = s.CallPageMethod("JobOpenings/Show-JobOpenings-Table-Mobile.aspx/GetAutoCompletionList_SearchText", "{""prefixText"":""C++"",""count"":10}")
        ' The title in its quotes is expected as one whole entry of the JSON answer.
        Assert.Contains("""Senior C++ Engineer""", answer)
    End Sub

    <Fact>
    Public Sub JobOpenings_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Const List As String = "JobOpenings/Show-JobOpenings-Table-Mobile.aspx"
        s.Open(List)
        s.Click("NewButton")
        ' Position 1 and department 3 are chosen by key; the show page is expected to name
        ' department 3 as Finance.
        s.SetField("JobPosition", "1")
        s.SetField("DepartmentID", "3")
        ' Years far ahead, 2031 and 2032, mark the two openings in the list and let ShowRow find
        ' the first by "2031".
        s.SetField("OpenDate", "2031-07-14")
        ' The two-line description checks that its second line reaches the show page.
        s.SetField("Description", "Lead the mobile team." & vbCrLf & "Second line of the job text.")
        s.Click("SaveButton")
        s.Open(List)
        s.Click("NewButton")
        s.SetField("JobPosition", "2")
        ' The second opening is saved with only a position and a date.
        s.SetField("OpenDate", "2032-08-15")
        s.Click("SaveButton")
        Dim html = s.Open(List)
        Assert.Contains("2031", html)
        Assert.Contains("2032", html)

        html = ShowRow(s, List, "2031")
        Assert.Contains("Second line of the job text.", html)
        Assert.Contains("Finance", html)
        s.Click("EditButton")
        ' Position 2 is expected to show as Account Manager once saved.
        s.SetField("JobPosition", "2")
        s.SetField("Description", "Hire the mobile team.")
        s.Click("SaveButton")
        html = ShowRow(s, List, "2031")
        Assert.Contains("Hire the mobile team.", html)
        Assert.Contains("Account Manager", html)

        s.Click("DeleteButton")
        ' With the opening deleted, no row of the list holds 2031.
        Assert.DoesNotContain("2031", s.Open(List))
    End Sub

    <Fact>
    Public Sub JobOpenings_AddWithoutJobPositionIsRefused()
        Dim s = SiteSession.SignedIn()
        ' The add page is opened directly, and the save is posted without choosing a job position.
        s.Open("JobOpenings/Add-JobOpenings-Mobile.aspx")
        s.SetField("OpenDate", "2033-01-01")
        s.SetField("Description", "No position given.")
        Dim html = s.Click("SaveButton")
        ' The URL staying on the add page shows the save did not go on to another page.
        Assert.Contains("Add-JobOpenings-Mobile.aspx", s.Url)
        Assert.Contains("Job Position is required.", html)
        ' No opening from 2033 reached the list.
        Assert.DoesNotContain("2033", s.Open("JobOpenings/Show-JobOpenings-Table-Mobile.aspx"))
    End Sub

End Class
