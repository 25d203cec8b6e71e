<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Departments_Table_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePaginationMobile" Src="~/Shared/InfinitePaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Departments_Table_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Departments" /></h1>
  <rc:DepartmentsTableControl ID="DepartmentsTableControl" runat="server">
    <div class="toolbar">
      <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
      <asp:ImageButton ID="NewButton" runat="server" AlternateText="New" ToolTip="Add a department" CausesValidation="false" ImageUrl="~/Shared/Images/New.png" />
    </div>
    <h2><asp:Literal ID="Title" runat="server" Text="Departments" /></h2>
    <div class="search">
      <asp:TextBox ID="SearchText" runat="server" />
      <uc:ThemeButtonMobile ID="SearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    </div>
    <div class="filter">
      <asp:Literal ID="NameLabel" runat="server" Text="Name" />
      <asp:DropDownList ID="NameFilter" runat="server" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" />
      <uc:ThemeButtonMobile ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
    </div>
    <table class="list">
      <asp:Repeater ID="DepartmentsTableControlRepeater" runat="server">
        <ItemTemplate>
          <asp:Repeater ID="DepartmentsTableControlRepeater1" runat="server">
            <ItemTemplate>
              <rc:DepartmentsTableControlRow ID="DepartmentsTableControlRow" runat="server">
                <tr>
                  <td><asp:CheckBox ID="SelectRow" runat="server" /></td>
                  <td><asp:Image ID="Photo" runat="server" /></td>
                  <td><asp:Label ID="Name" runat="server" /></td>
                  <td><asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="Show" ToolTip="Show this department" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" /></td>
                </tr>
              </rc:DepartmentsTableControlRow>
            </ItemTemplate>
          </asp:Repeater>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:InfinitePaginationMobile ID="Pagination" runat="server" />
  </rc:DepartmentsTableControl>
</asp:Content>
