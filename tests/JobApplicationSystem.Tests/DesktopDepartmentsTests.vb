Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The desktop pages of Departments (on the desktop master page and page class), driven through the running site.
Public Class DesktopDepartmentsTests

    ''' <summary>
    ''' Every test starts from this list page, or from the Show and Edit pages reached through its
    ''' row buttons.
    ''' </summary>
    Private Const List As String = "Departments/Group-By-Departments-Table.aspx"

    <Fact>
    Public Sub GroupBy_ListsSearchesFiltersSortsPagesAndExpands()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(List)
        ' The three seeded departments must come first, in this order.
        Assert.Equal({"Engineering", "Sales", "Finance"}, SiteSession.Cells(html, "Name").GetRange(0, 3))
        ' The first department opens with its positions; the others open with the expand button.
        Assert.Contains("Software Developer", SiteSession.Cells(html, "Title1"))
        ' Title1 holds the position titles of a department's nested table. Expanding Sales must
        ' show its Account Manager.
        Assert.Contains("Account Manager", SiteSession.Cells(s.Click(SiteSession.RowButton(html, "ExpandRowButton", "Name", "Sales")), "Title1"))

        s.SetField("SearchText", "Fin")
        Assert.Equal({"Finance"}, SiteSession.Cells(s.Click("SearchButton"), "Name"))
        s.SetField("SearchText", "")
        s.SetField("NameFilter", "Sales")
        Assert.Equal({"Sales"}, SiteSession.Cells(s.Click("FilterButton"), "Name"))
        s.SetField("NameFilter", "--ANY--")
        ' Descending by name gives Sales, Finance, Engineering. Only these three are kept, because
        ' other tests add departments.
        s.SetField("OrderSort", "Name Desc")
        html = s.Click("OrderSort")
        Assert.Equal({"Sales", "Finance", "Engineering"}, SiteSession.Cells(html, "Name").FindAll(Function(n) n = "Sales" OrElse n = "Finance" OrElse n = "Engineering"))

        s.SetField("Pagination$_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("Pagination$_PageSizeButton"), "Name").Count)
        ' Sales comes before Finance and Engineering in the sorted list, so with two rows per page
        ' it must not appear on the next page.
        Assert.DoesNotContain("Sales", SiteSession.Cells(s.Click("Pagination$_NextPage"), "Name"))
    End Sub

    <Fact>
    Public Sub GroupBy_ExcelHoldsTheListedRows()
        Dim s = SiteSession.SignedIn()
        s.Open(List)
        s.SetField("SearchText", "Fin")
        s.Click("SearchButton")
        Dim file = s.Click("ExcelButton")
        Assert.Contains("Finance", file)
        Assert.DoesNotContain("Engineering", file)
        ' The export must be a file rather than the page's HTML, and must hold only the searched
        ' department.
        Assert.DoesNotContain("<html", file)
    End Sub

    <Fact>
    Public Sub Departments_NewEditShowAndDelete()
        Dim s = SiteSession.SignedIn()
        ' Six hex characters of a new GUID make the department name unique for each run.
        Dim name = "Legal " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' New opens the Add page in a pop-up through a startup script.
        s.Open(List)
        Assert.Contains("Add-Departments.aspx", s.ClickPopup("NewButton"))
        s.SetField("Name", name)
        s.Click("SaveButton")
        Dim html = s.Open(List)
        Assert.Contains(name, SiteSession.Cells(html, "Name"))

        s.Click(SiteSession.RowButton(html, "EditRowButton", "Name", name))
        Assert.Contains("Edit-Departments.aspx", s.Url)
        Dim showUrl = s.Url.Replace("Edit-Departments", "Show-Departments")
        s.SetField("Name", name & " Affairs")
        s.Click("SaveButton")
        ' The new name must show on the Show page, which is reached by swapping the page name in
        ' the Edit URL.
        Assert.Equal({name & " Affairs"}, SiteSession.Cells(s.Open(showUrl), "Name"))
        s.Click("EditButton")
        ' Edit on the Show page must lead back to the same record's Edit URL.
        Assert.Equal(showUrl.Replace("Show-Departments", "Edit-Departments"), s.Url)

        html = s.Open(List)
        html = s.Click(SiteSession.RowButton(html, "DeleteRowButton", "Name", name & " Affairs"))
        Assert.DoesNotContain(name & " Affairs", SiteSession.Cells(html, "Name"))
    End Sub

    ' Ticks or unticks the position on a department's Show page, saves, and shows the positions included.
    Private Shared Function TickPosition(s As SiteSession, position As String, tick As Boolean) As String
        s.TickRow("PositionsTableControl", "Title1", position, tick, "SaveButton")
        ' After the save, the "--Included--" filter limits the table to the positions the
        ' department includes, so the returned HTML lists only those under Title1.
        s.SetField("ShowSelectedFilter", "--Included--")
        Return s.Click("ShowSelectedFilter")
    End Function

    <Fact>
    Public Sub New_OpensTheAddPageWithoutSaveAndNew()
        Dim s = SiteSession.SignedIn()
        s.Open(List)
        ' The Add page reached through the pop-up has no SaveAndNewButton, while the same page
        ' opened directly has one.
        Assert.DoesNotContain("SaveAndNewButton", s.ClickPopup("NewButton"))
        Assert.Contains("SaveAndNewButton", s.Open("Departments/Add-Departments.aspx"))
    End Sub

    <Fact>
    Public Sub Show_TickedPositionsBecomeTheDepartmentsOpenings()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(List)
        s.Click(SiteSession.RowButton(html, "EditRowButton", "Name", "Sales"))
        s.Open(s.Url.Replace("Edit-Departments", "Show-Departments"))
        ' Ticking adds Software Developer to Sales, and unticking removes it again, which restores
        ' the seeded state.
        Assert.Contains("Software Developer", SiteSession.Cells(TickPosition(s, "Software Developer", True), "Title1"))
        Assert.DoesNotContain("Software Developer", SiteSession.Cells(TickPosition(s, "Software Developer", False), "Title1"))
    End Sub

    <Fact>
    Public Sub GroupBy_SaveOfUntickedPositionsIsAllOrNothing()
        Dim s = SiteSession.SignedIn()
        Dim title = "Auditor " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The new position is created on the mobile positions page, then ticked in Engineering's
        ' row on the list.
        s.Open("Positions/Show-Positions-Table-Mobile.aspx")
        s.Click("NewButton")
        s.SetField("Title", title)
        s.Click("SaveButton")
        s.Open(List)
        s.TickRow("PositionsTableControl", "Title1", title, True, "SaveButton")

        ' Engineering's row: untick the new position, then Software Developer, whose opening has an application.
        Assert.Contains("FOREIGN KEY constraint failed", s.TickRows("PositionsTableControl", "Title1", {title, "Software Developer"}, False, "SaveButton"))
        ' The failed save removes neither opening.
        Assert.Contains(title, SiteSession.Cells(SiteSession.SignedIn().Open(List), "Title1"))
    End Sub

    <Fact>
    Public Sub GroupBy_PhotoHoverAsksThePageForThePhoto()
        Dim name = "Pictured " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The bytes returned here are what the photo link must serve at the end of the test.
        Dim png = DepartmentsPositionsJobOpeningsTests.AddDepartmentWithPhoto(name)
        Dim s = SiteSession.SignedIn()
        s.Open(List)
        s.SetField("SearchText", name)
        ' The photo's mouse-over calls PageMethods.GetImage(table, record, field, title, close text, ...), which the page's script defines.
        Dim html = WebUtility.HtmlDecode(s.Click("SearchButton"))
        Assert.Contains("PageMethods.get_path(), 'GetImage'", html)
        ' The quantifier {5} needs five escaped-quoted arguments in a row. Captures keeps each
        ' repetition in call order, so a(0) to a(4) are table, record, field, title and close
        ' text.
        Dim args = Regex.Match(html, "PageMethods\.GetImage\((?:\\""([^\\]*)\\"", ){5}")
        Assert.True(args.Success, "The photo asks for no preview")
        Dim a = args.Groups(1).Captures
        ' Doubled braces in String.Format produce literal JSON braces. The five captured arguments
        ' are sent together with persist false and a fixed pop-up size.
        Dim answer = s.CallPageMethod(List & "/GetImage", String.Format("{{""tableName"":""{0}"",""recordID"":""{1}"",""columnName"":""{2}"",""title"":""{3}"",""closeBtnText"":""{4}"",""persist"":false,""popupWindowHeight"":200,""popupWindowWidth"":300,""popupWindowScrollBar"":true}}", a(0), a(1), a(2), a(3), a(4)))
        ' The answer's content is the image tag of the department's photo.
        Dim src = Regex.Match(answer, "\\u003cIMG alt =\\""Photo\\"" src =\\""\.\./(Shared/ExportFieldValue\.aspx\?[^\\]*)\\""/\\u003e")
        Assert.True(src.Success, answer)
        s.Open(WebUtility.HtmlDecode(src.Groups(1).Value))
        Assert.Equal(png, s.Bytes)
    End Sub

    <Fact>
    Public Sub Show_WithoutItsRecordParameterSaysSo()
        Dim s = SiteSession.SignedIn()
        ' Without its Departments parameter, the Show page reports the missing parameter.
        Assert.Contains("The URL parameter Departments is missing.", s.Open("Departments/Show-Departments.aspx"))
    End Sub

    <Fact>
    Public Sub DesktopPage_SignedOutGoesToSignInAndBack()
        ' A new SiteSession that is not signed in.
        Dim s As New SiteSession()
        s.Open(List)
        ' A desktop page sends a signed-out visitor to the mobile sign-in page. Signing in there
        ' must return the visitor to the list first asked for.
        Assert.Contains("SignInMobile.aspx", s.Url)
        s.SetField("UserName", "admin")
        s.SetField("Password", "admin")
        s.Click("OKButton")
        Assert.Contains("Group-By-Departments-Table.aspx", s.Url)
    End Sub

End Class
