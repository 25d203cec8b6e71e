<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_UserRole_Table_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePaginationMobile" Src="~/Shared/InfinitePaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_UserRole_Table_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="User Roles" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
  <div class="toolbar">
    <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User Role" /></h2>
    <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="Add a user role" CausesValidation="false" />
  </div>
  <div class="filters">
    <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
    <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    <asp:Literal ID="UserIDLabel" runat="server" Text="User" />
    <asp:DropDownList ID="UserIDFilter" runat="server" AutoPostBack="true" />
    <asp:Literal ID="RoleIDLabel" runat="server" Text="Role" />
    <asp:DropDownList ID="RoleIDFilter" runat="server" AutoPostBack="true" />
    <uc:ThemeButtonMobile ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
  </div>
  <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
    <ItemTemplate>
      <asp:Repeater ID="UserRoleTableControlRepeater1" runat="server">
        <ItemTemplate>
          <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
            <div class="row">
              <asp:CheckBox ID="SelectRow" runat="server" Visible="false" />
              <asp:Label ID="UserId0" runat="server" CssClass="row-title" />
              <span class="row-detail"><asp:Literal ID="RoleID" runat="server" /></span>
              <asp:ImageButton ID="ViewRowButton" runat="server" ImageUrl="~/Shared/Images/Show.png" AlternateText="View" ToolTip="Show this user role" CausesValidation="false" />
            </div>
          </rc:UserRoleTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </ItemTemplate>
  </asp:Repeater>
  <uc:InfinitePaginationMobile ID="Pagination" runat="server" />
</rc:UserRoleTableControl>
</asp:Content>
