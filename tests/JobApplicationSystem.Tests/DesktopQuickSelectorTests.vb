Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' The desktop quick selector pages, opened as their openers open them, driven through the running site.
Public Class DesktopQuickSelectorTests

    <Fact>
    Public Sub Departments_ListsSearchesAndHandsThePickBackToItsOpener()
        Dim s = SiteSession.SignedIn()
        ' The department filter of the departments list opens the selector with its own field as Target.
        Dim opener = Regex.Match(WebUtility.HtmlDecode(s.Open("Departments/Group-By-Departments-Table.aspx")), "id=""(\w*NameFilter)"" onClick=""initializePopupPage\(this, '([^']*)'")
        Assert.True(opener.Success, "The department filter opens no selector")
        Dim html = s.Open(opener.Groups(2).Value)
        Assert.Equal({"Engineering", "Finance", "Sales"}, SiteSession.Cells(html, "QuickSelectorItem").FindAll(Function(n) n = "Sales" OrElse n = "Finance" OrElse n = "Engineering"))

        s.SetField("Search", "Fin")
        html = WebUtility.HtmlDecode(s.Click("SearchButton"))
        Assert.Equal({"Finance"}, SiteSession.Cells(html, "QuickSelectorItem"))
        ' A click on the row picks Finance into the selection list and commits it to the opener's field.
        Dim list = Regex.Match(html, "<select name=""[^""]*"" size=""1"" id=""(\w*QSSelection)"" [^>]*data-target=""" & opener.Groups(1).Value & """")
        Assert.True(list.Success, "The selection list does not name the opener's field")
        Assert.Contains("<tr onclick=""selectorMultiSelectRowClick(this, '" & list.Groups(1).Value & "', 'Finance', 'Finance', '');CommitSelection();"">", html)
    End Sub

    <Fact>
    Public Sub Departments_EnterInTheSearchBoxLeavesEachRowItsOwnText()
        Dim s = SiteSession.SignedIn()
        Dim opener = Regex.Match(WebUtility.HtmlDecode(s.Open("JobOpenings/Group-By-JobOpenings-Table.aspx")), "onClick=""initializePopupPage\(this, '([^']*Departments-QuickSelector[^']*)'")
        s.Open(opener.Groups(1).Value)
        s.SetField("Search", "Fin")
        ' Enter posts the form through its first submit button, the header's, not through Search.
        Dim html = WebUtility.HtmlDecode(s.Click("_HeaderSettings"))
        For Each name In {"Engineering", "Finance", "Sales"}
            Assert.Matches("'" & name & "', ''\);CommitSelection\(\);"">\s*<td class=""QuickSelectorItem"">" & name & "</td>", html)
        Next
    End Sub

End Class
