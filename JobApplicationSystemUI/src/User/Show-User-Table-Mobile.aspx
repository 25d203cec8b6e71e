<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_User_Table_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePaginationMobile" Src="~/Shared/InfinitePaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_User_Table_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="Users" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserTableControl ID="UserTableControl" runat="server">
  <div class="toolbar">
    <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User" /></h2>
    <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="Add a user" CausesValidation="false" />
  </div>
  <div class="search">
    <asp:TextBox ID="SearchText" runat="server" />
    <uc:ThemeButtonMobile ID="SearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
  </div>
  <div class="filters">
    <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
    <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    <asp:Literal ID="LastnameLabel" runat="server" Text="Last Name" />
    <asp:DropDownList ID="LastnameFilter" runat="server" AutoPostBack="true" />
    <uc:ThemeButtonMobile ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
  </div>
  <asp:Repeater ID="UserTableControlRepeater" runat="server">
    <ItemTemplate>
      <asp:Repeater ID="UserTableControlRepeater1" runat="server">
        <ItemTemplate>
          <rc:UserTableControlRow ID="UserTableControlRow" runat="server">
            <div class="row">
              <asp:CheckBox ID="SelectRow" runat="server" Visible="false" />
              <asp:Label ID="UserName0" runat="server" CssClass="row-title" />
              <asp:Label ID="Firstname" runat="server" CssClass="row-detail" />
              <asp:ImageButton ID="ViewRowButton" runat="server" ImageUrl="~/Shared/Images/Show.png" AlternateText="View" ToolTip="Show this user" CausesValidation="false" />
            </div>
          </rc:UserTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </ItemTemplate>
  </asp:Repeater>
  <uc:InfinitePaginationMobile ID="Pagination" runat="server" />
</rc:UserTableControl>
</asp:Content>
