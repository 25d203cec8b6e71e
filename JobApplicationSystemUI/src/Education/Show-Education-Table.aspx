<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Education_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePagination" Src="~/Shared/InfinitePagination.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EducationTableControl ID="EducationTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Education" /></h1>
    <input type="hidden" id="EducationTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New education" CausesValidation="false" />
      <asp:ImageButton ID="ExcelButton" runat="server" ImageUrl="~/Shared/Images/Excel.png" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
      <asp:ImageButton ID="PDFButton" runat="server" ImageUrl="~/Shared/Images/PDF.png" AlternateText="PDF" ToolTip="Export to PDF" CausesValidation="false" />
      <asp:ImageButton ID="WordButton" runat="server" ImageUrl="~/Shared/Images/Word.png" AlternateText="Word" ToolTip="Export to Word" CausesValidation="false" />
      <asp:ImageButton ID="ImportButton" runat="server" ImageUrl="~/Shared/Images/Import.png" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
      <asp:ImageButton ID="ResetButton" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="ActionsButton" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="FiltersButton" runat="server" Button-Text="Filters" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
      <asp:Literal ID="ApplicationIDLabel1" runat="server" Text="Application" />
      <BaseClasses:QuickSelector ID="ApplicationIDFilter" runat="server" />
      <asp:Literal ID="AttendedFromLabel1" runat="server" Text="Attended From" />
      <asp:TextBox ID="AttendedFromFromFilter" runat="server" Columns="10" /> - <asp:TextBox ID="AttendedFromToFilter" runat="server" Columns="10" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <tr><th></th><th>Application</th><th>School Name</th><th>School Location</th><th>Attended From</th><th>Attended To</th><th>Major</th><th>Minor</th><th>Credit Hours</th><th>Graduate</th></tr>
      <asp:Repeater ID="EducationTableControlRepeater" runat="server">
        <ItemTemplate>
          <asp:Repeater ID="EducationTableControlRepeater1" runat="server">
            <ItemTemplate>
              <rc:EducationTableControlRow ID="EducationTableControlRow" runat="server">
                <tr>
                  <td><asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                    <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                  <td class="ApplicationID"><asp:LinkButton ID="ApplicationID" runat="server" CausesValidation="false" /></td><asp:Literal ID="ApplicationIDLabel" runat="server" Visible="false" Text="Application" />
                  <td class="SchoolName"><asp:Literal ID="SchoolName" runat="server" /></td><asp:Literal ID="SchoolNameLabel" runat="server" Visible="false" Text="School Name" />
                  <td class="SchoolLocation"><asp:Literal ID="SchoolLocation" runat="server" /></td><asp:Literal ID="SchoolLocationLabel" runat="server" Visible="false" Text="School Location" />
                  <td class="AttendedFrom"><asp:Literal ID="AttendedFrom" runat="server" /></td><asp:Literal ID="AttendedFromLabel" runat="server" Visible="false" Text="Attended From" />
                  <td class="AttendedTo"><asp:Literal ID="AttendedTo" runat="server" /></td><asp:Literal ID="AttendedToLabel" runat="server" Visible="false" Text="Attended To" />
                  <td class="Major"><asp:Literal ID="Major" runat="server" /></td><asp:Literal ID="MajorLabel" runat="server" Visible="false" Text="Major" />
                  <td class="Minor"><asp:Literal ID="Minor" runat="server" /></td><asp:Literal ID="MinorLabel" runat="server" Visible="false" Text="Minor" />
                  <td class="CreditHoursCompleted"><asp:Literal ID="CreditHoursCompleted" runat="server" /></td><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Visible="false" Text="Credit Hours" />
                  <td class="Graduate"><asp:Literal ID="Graduate" runat="server" /></td><asp:Literal ID="GraduateLabel" runat="server" Visible="false" Text="Graduate" />
                </tr>
              </rc:EducationTableControlRow>
            </ItemTemplate>
          </asp:Repeater>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:InfinitePagination ID="Pagination" runat="server" />
  </rc:EducationTableControl>
</asp:Content>
