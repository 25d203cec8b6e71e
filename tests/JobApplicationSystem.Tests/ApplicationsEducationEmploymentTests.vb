Imports System.Text.RegularExpressions
Imports Xunit

' The mobile pages of Applications, Education and EmploymentHistory, driven through the running site.
' None of the three tables has a required field, so no page refuses a missing value.
Public Class ApplicationsEducationEmploymentTests

    ''' <summary>
    ''' Drives the mobile list, show, add, edit and delete pages of Applications, Education and
    ''' EmploymentHistory through a signed-in SiteSession, judging each step by the HTML it returns
    ''' and by the cells that SiteSession.Cells collects under a field name. The list tests rely on
    ''' the seeded rows (Smith, Jones, Brown and their schools and employers), then try the page
    ''' size, the next page, a search and the view of the single row found. The add, edit and delete
    ''' tests save two records with random suffixes, so runs don't collide, then edit and delete the
    ''' second and check that the first remains. Education and employment rows are also checked on
    ''' their application's show page, where they appear under SchoolName and EmployerName.
    ''' </summary>
    Private Const ApplicationsList As String = "Applications/Show-Applications-Table-Mobile.aspx"
    Private Const EducationList As String = "Education/Show-Education-Table-Mobile.aspx"
    Private Const EmploymentList As String = "EmploymentHistory/Show-EmploymentHistory-Table-Mobile.aspx"

    ' Searches a list page and returns its HTML.
    Private Shared Function Search(s As SiteSession, listPath As String, text As String) As String
        ' The list page is opened first, so the search posts from that page wherever the session
        ' was left.
        s.Open(listPath)
        s.SetField("SearchText", text)
        Return s.Click("SearchButton$_Button")
    End Function

    ' Searches a list page and shows the first row found.
    Private Shared Function ShowFound(s As SiteSession, listPath As String, text As String) As String
        ' The search's HTML is not used: the click acts on the page the search left, so text must
        ' match at least one row, and the first row shown is the one viewed.
        Search(s, listPath, text)
        Return s.Click("ViewRowButton")
    End Function

    Private Shared Function Unique(prefix As String) As String
        ' Six hex digits of a new GUID follow the prefix with no space, e.g. "Adams" gives
        ' "Adams3f9a1c"; the Education and employer prefixes carry their own trailing space.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    <Fact>
    Public Sub Applications_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(ApplicationsList)
        Assert.Contains("Smith", SiteSession.Cells(html, "LastName"))
        Assert.Contains("Brown", SiteSession.Cells(html, "LastName"))

        ' With a page size of 2 the refreshed list holds exactly two LastName cells.
        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "LastName").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "LastName").Count > 2)

        ' The search must leave exactly one row, whose LastName is Jones.
        Assert.Equal({"Jones"}, SiteSession.Cells(Search(s, ApplicationsList, "Jones"), "LastName"))
        ' The view click acts on the search result, so the show page is Jones's application, with
        ' its address and its education and employment rows.
        html = s.Click("ViewRowButton")
        Assert.Contains("7 Oak Avenue", html)
        Assert.Contains("City College", SiteSession.Cells(html, "SchoolName"))
        Assert.Contains("Northwind Traders", SiteSession.Cells(html, "EmployerName"))
    End Sub

    <Fact>
    Public Sub Applications_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Adams"), second = Unique("Baker")
        ' Each array is a last name, city, state and the JobOpeningID value stored for the new
        ' application.
        For Each values In {({first, "Salem", "OR", "1"}), ({second, "Reno", "NV", "2"})}
            s.Open(ApplicationsList)
            s.Click("NewButton")
            s.SetField("FirstName", "Ann")
            s.SetField("LastName", values(0))
            s.SetField("City", values(1))
            s.SetField("State", values(2))
            s.SetField("JobOpeningID", values(3))
            s.Click("SaveButton")
        Next
        ' Searching by the unique last name narrows the list to the one new record before it is
        ' viewed.
        Assert.Contains("Salem", ShowFound(s, ApplicationsList, first))
        Assert.Contains("Reno", ShowFound(s, ApplicationsList, second))

        ' The edit acts on the show page left by the line above, which is the second record.
        s.Click("EditButton")
        s.SetField("City", "Carson City")
        s.Click("SaveButton")
        Assert.Contains("Carson City", ShowFound(s, ApplicationsList, second))

        ' The delete is clicked on the second record's show page, left by ShowFound above.
        s.Click("DeleteButton")
        ' The second record is gone from the search, while the first is still found exactly once.
        Assert.Empty(SiteSession.Cells(Search(s, ApplicationsList, second), "LastName"))
        Assert.Equal({first}, SiteSession.Cells(Search(s, ApplicationsList, first), "LastName"))
    End Sub

    <Fact>
    Public Sub Education_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(EducationList)
        Assert.Contains("State University", SiteSession.Cells(html, "SchoolName"))
        Assert.Contains("Tech Institute", SiteSession.Cells(html, "SchoolName"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "SchoolName").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "SchoolName").Count > 2)

        Assert.Equal({"City College"}, SiteSession.Cells(Search(s, EducationList, "City College"), "SchoolName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Jones, Mary", html)
        Assert.Contains("Marketing", html)
    End Sub

    <Fact>
    Public Sub Education_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Lake College "), second = Unique("Hill School ")
        ' Applications 1 and 3 are Smith's and Brown's.
        For Each values In {({first, "1"}), ({second, "3"})}
            s.Open(EducationList)
            s.Click("NewButton")
            ' The application is chosen by its key, so the school appears on that applicant's show
            ' page.
            s.SetField("ApplicationID", values(1))
            s.SetField("SchoolName", values(0))
            s.SetField("Major", "History")
            s.Click("SaveButton")
        Next
        ' The new schools are checked on the applications' show pages, under the SchoolName cells
        ' of their education rows.
        Assert.Contains(first, SiteSession.Cells(ShowFound(s, ApplicationsList, "Smith"), "SchoolName"))
        Assert.Contains(second, SiteSession.Cells(ShowFound(s, ApplicationsList, "Brown"), "SchoolName"))

        ShowFound(s, EducationList, second)
        s.Click("EditButton")
        s.SetField("Major", "Geography")
        s.Click("SaveButton")
        Assert.Contains("Geography", ShowFound(s, EducationList, second))

        s.Click("DeleteButton")
        Assert.Empty(SiteSession.Cells(Search(s, EducationList, second), "SchoolName"))
        Assert.Equal({first}, SiteSession.Cells(Search(s, EducationList, first), "SchoolName"))
    End Sub

    <Fact>
    Public Sub EmploymentHistory_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(EmploymentList)
        Assert.Contains("Acme Software", SiteSession.Cells(html, "EmployerName"))
        Assert.Contains("Contoso Ltd", SiteSession.Cells(html, "EmployerName"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, SiteSession.Cells(s.Click("_PageSizeButton"), "EmployerName").Count)
        Assert.True(SiteSession.Cells(s.Click("_NextPage"), "EmployerName").Count > 2)

        Assert.Equal({"Northwind Traders"}, SiteSession.Cells(Search(s, EmploymentList, "Northwind"), "EmployerName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Jones, Mary", html)
        Assert.Contains("Sales Associate", html)
    End Sub

    <Fact>
    Public Sub EmploymentHistory_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Globex "), second = Unique("Initech ")
        ' Applications 1 and 2 are Smith's and Jones's.
        For Each values In {({first, "1"}), ({second, "2"})}
            s.Open(EmploymentList)
            s.Click("NewButton")
            ' The employer row is linked through the ApplicantID field, set to the application's
            ' key.
            s.SetField("ApplicantID", values(1))
            s.SetField("EmployerName", values(0))
            s.SetField("JobTitle", "Clerk")
            s.Click("SaveButton")
        Next
        ' The new employers appear as EmployerName cells on the show pages of Smith's and Jones's
        ' applications.
        Assert.Contains(first, SiteSession.Cells(ShowFound(s, ApplicationsList, "Smith"), "EmployerName"))
        Assert.Contains(second, SiteSession.Cells(ShowFound(s, ApplicationsList, "Jones"), "EmployerName"))

        ShowFound(s, EmploymentList, second)
        s.Click("EditButton")
        s.SetField("JobTitle", "Manager")
        s.Click("SaveButton")
        Assert.Contains("Manager", ShowFound(s, EmploymentList, second))

        s.Click("DeleteButton")
        Assert.Empty(SiteSession.Cells(Search(s, EmploymentList, second), "EmployerName"))
        Assert.Equal({first}, SiteSession.Cells(Search(s, EmploymentList, first), "EmployerName"))
    End Sub

End Class
