Imports System.Text.RegularExpressions
Imports Xunit

' The mobile pages of Applications, Education and EmploymentHistory, driven through the running site.
Public Class ApplicationsEducationEmploymentTests

    Private Const ApplicationsList As String = "Applications/Show-Applications-Table-Mobile.aspx"
    Private Const EducationList As String = "Education/Show-Education-Table-Mobile.aspx"
    Private Const EmploymentList As String = "EmploymentHistory/Show-EmploymentHistory-Table-Mobile.aspx"

    ' Text of the labels (spans) whose ID ends with "_" & id, in page order.
    Private Shared Function Cells(html As String, id As String) As List(Of String)
        Dim result As New List(Of String)
        For Each m As Match In Regex.Matches(html, "<span id=""[^""]*_" & id & """[^>]*>([^<]*)</span>")
            result.Add(System.Net.WebUtility.HtmlDecode(m.Groups(1).Value).Trim())
        Next
        Return result
    End Function

    ' Searches a list page and returns the row labels named id.
    Private Shared Function Search(s As SiteSession, listPath As String, text As String, id As String) As List(Of String)
        s.Open(listPath)
        s.SetField("SearchText", text)
        Return Cells(s.Click("SearchButton$_Button"), id)
    End Function

    ' Searches a list page and shows the first row found.
    Private Shared Function ShowFound(s As SiteSession, listPath As String, text As String) As String
        s.Open(listPath)
        s.SetField("SearchText", text)
        s.Click("SearchButton$_Button")
        Return s.Click("ViewRowButton")
    End Function

    ' Value of the first option of a select list whose text contains the given text.
    Private Shared Function OptionValue(html As String, selectId As String, text As String) As String
        Dim list = Regex.Match(html, "<select name=""[^""]*\$" & selectId & """[\s\S]*?</select>").Value
        Return Regex.Match(list, "<option[^>]*value=""([^""]*)""[^>]*>[^<]*" & Regex.Escape(text)).Groups(1).Value
    End Function

    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    <Fact>
    Public Sub Applications_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(ApplicationsList)
        Assert.Contains("Smith", Cells(html, "LastName"))
        Assert.Contains("Jones", Cells(html, "LastName"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, Cells(s.Click("_PageSizeButton"), "LastName").Count)
        Assert.True(Cells(s.Click("_NextPage"), "LastName").Count > 2)

        Assert.Equal({"Jones"}, Search(s, ApplicationsList, "Jones", "LastName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("7 Oak Avenue", html)
        Assert.Contains("City College", Cells(html, "SchoolName"))
        Assert.Contains("Northwind Traders", Cells(html, "EmployerName"))
    End Sub

    <Fact>
    Public Sub Applications_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Adams"), second = Unique("Baker")
        For Each pair In {({first, "Salem", "OR"}), ({second, "Reno", "NV"})}
            s.Open(ApplicationsList)
            Dim html = s.Click("NewButton")
            s.SetField("FirstName", "Ann")
            s.SetField("LastName", pair(0))
            s.SetField("City", pair(1))
            s.SetField("State", OptionValue(html, "State", pair(2)))
            s.SetField("JobOpeningID", OptionValue(html, "JobOpeningID", "Software"))
            s.Click("SaveButton")
        Next
        Assert.Contains("Salem", ShowFound(s, ApplicationsList, first))
        Assert.Contains("Reno", ShowFound(s, ApplicationsList, second))

        s.Click("EditButton")
        s.SetField("City", "Carson City")
        s.Click("SaveButton")
        Assert.Contains("Carson City", ShowFound(s, ApplicationsList, second))

        s.Click("DeleteButton")
        Assert.Empty(Search(s, ApplicationsList, second, "LastName"))
        Assert.Equal({first}, Search(s, ApplicationsList, first, "LastName"))
    End Sub

    <Fact>
    Public Sub Education_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(EducationList)
        Assert.Contains("State University", Cells(html, "SchoolName"))
        Assert.Contains("Tech Institute", Cells(html, "SchoolName"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, Cells(s.Click("_PageSizeButton"), "SchoolName").Count)
        Assert.True(Cells(s.Click("_NextPage"), "SchoolName").Count > 2)

        Assert.Equal({"City College"}, Search(s, EducationList, "City College", "SchoolName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Business", html)
        Assert.Contains("Marketing", html)
    End Sub

    <Fact>
    Public Sub Education_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Lake College "), second = Unique("Hill School ")
        For Each pair In {({first, "Smith"}), ({second, "Brown"})}
            s.Open(EducationList)
            Dim html = s.Click("NewButton")
            s.SetField("ApplicationID", OptionValue(html, "ApplicationID", pair(1)))
            s.SetField("SchoolName", pair(0))
            s.SetField("Major", "History")
            s.Click("SaveButton")
        Next
        Assert.Contains("Smith", ShowFound(s, EducationList, first))
        Assert.Contains("Brown", ShowFound(s, EducationList, second))

        s.Click("EditButton")
        s.SetField("Major", "Geography")
        s.Click("SaveButton")
        Assert.Contains("Geography", ShowFound(s, EducationList, second))

        s.Click("DeleteButton")
        Assert.Empty(Search(s, EducationList, second, "SchoolName"))
        Assert.Equal({first}, Search(s, EducationList, first, "SchoolName"))
    End Sub

    <Fact>
    Public Sub EmploymentHistory_ListSearchPageAndShow()
        Dim s = SiteSession.SignedIn()
        Dim html = s.Open(EmploymentList)
        Assert.Contains("Acme Software", Cells(html, "EmployerName"))
        Assert.Contains("Contoso Ltd", Cells(html, "EmployerName"))

        s.SetField("_PageSize", "2")
        Assert.Equal(2, Cells(s.Click("_PageSizeButton"), "EmployerName").Count)
        Assert.True(Cells(s.Click("_NextPage"), "EmployerName").Count > 2)

        Assert.Equal({"Northwind Traders"}, Search(s, EmploymentList, "Northwind", "EmployerName"))
        html = s.Click("ViewRowButton")
        Assert.Contains("Sales Associate", html)
        Assert.Contains("Seattle", html)
    End Sub

    <Fact>
    Public Sub EmploymentHistory_AddEditDelete()
        Dim s = SiteSession.SignedIn()
        Dim first = Unique("Globex "), second = Unique("Initech ")
        For Each pair In {({first, "Smith"}), ({second, "Jones"})}
            s.Open(EmploymentList)
            Dim html = s.Click("NewButton")
            s.SetField("ApplicantID", OptionValue(html, "ApplicantID", pair(1)))
            s.SetField("EmployerName", pair(0))
            s.SetField("JobTitle", "Clerk")
            s.Click("SaveButton")
        Next
        Assert.Contains("Smith", ShowFound(s, EmploymentList, first))
        Assert.Contains("Jones", ShowFound(s, EmploymentList, second))

        s.Click("EditButton")
        s.SetField("JobTitle", "Manager")
        s.Click("SaveButton")
        Assert.Contains("Manager", ShowFound(s, EmploymentList, second))

        s.Click("DeleteButton")
        Assert.Empty(Search(s, EmploymentList, second, "EmployerName"))
        Assert.Equal({first}, Search(s, EmploymentList, first, "EmployerName"))
    End Sub

End Class
