<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_JobOpenings_Table_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePaginationMobile" Src="~/Shared/InfinitePaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_JobOpenings_Table_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Job Openings" /></h1>
  <rc:JobOpeningsTableControl ID="JobOpeningsTableControl" runat="server">
    <div class="toolbar">
      <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
      <asp:ImageButton ID="NewButton" runat="server" AlternateText="New" ToolTip="Add a job opening" CausesValidation="false" ImageUrl="~/Shared/Images/New.png" />
    </div>
    <h2><asp:Literal ID="Title" runat="server" Text="Job Openings" /></h2>
    <div class="search">
      <asp:TextBox ID="SearchText" runat="server" />
      <uc:ThemeButtonMobile ID="SearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    </div>
    <div class="filter">
      <asp:Literal ID="JobPositionLabel" runat="server" Text="Job Position" />
      <asp:DropDownList ID="JobPositionFilter" runat="server" />
      <asp:Literal ID="DepartmentIDLabel" runat="server" Text="Department" />
      <asp:DropDownList ID="DepartmentIDFilter" runat="server" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" />
      <uc:ThemeButtonMobile ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
    </div>
    <table class="list">
      <asp:Repeater ID="JobOpeningsTableControlRepeater" runat="server">
        <ItemTemplate>
          <asp:Repeater ID="JobOpeningsTableControlRepeater1" runat="server">
            <ItemTemplate>
              <rc:JobOpeningsTableControlRow ID="JobOpeningsTableControlRow" runat="server">
                <tr>
                  <td><asp:CheckBox ID="SelectRow" runat="server" /></td>
                  <td><asp:Label ID="JobPosition" runat="server" /></td>
                  <td><asp:Literal ID="DepartmentID" runat="server" /></td>
                  <td><asp:Literal ID="OpenDate" runat="server" /></td>
                  <td><asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="Show" ToolTip="Show this job opening" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" /></td>
                </tr>
              </rc:JobOpeningsTableControlRow>
            </ItemTemplate>
          </asp:Repeater>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:InfinitePaginationMobile ID="Pagination" runat="server" />
  </rc:JobOpeningsTableControl>
</asp:Content>
