<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Applications_Table_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Applications_Table_Mobile" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePaginationMobile" Src="~/Shared/InfinitePaginationMobile.ascx" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
    <h1><asp:Literal ID="PageTitle" runat="server" Text="Applications" /></h1>
    <h2><asp:Literal ID="Title" runat="server" Text="Applications" /></h2>
    <div class="toolbar">
      <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
      <asp:ImageButton ID="NewButton" runat="server" AlternateText="New" ToolTip="New" CausesValidation="false" ImageUrl="~/Shared/Images/New.png" />
    </div>
    <div class="search">
      <asp:TextBox ID="SearchText" runat="server" />
      <uc:ThemeButtonMobile ID="SearchButton" runat="server" Button-Text="Search" Button-CausesValidation="false" />
    </div>
    <div class="filter">
      <asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" /> <asp:DropDownList ID="LastNameFilter" runat="server" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" /> <asp:DropDownList ID="OrderSort" runat="server" />
      <uc:ThemeButtonMobile ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
    </div>
    <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
      <ItemTemplate>
        <asp:Repeater ID="ApplicationsTableControlRepeater1" runat="server">
          <ItemTemplate>
          <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
            <div class="row">
              <asp:CheckBox ID="SelectRow" runat="server" Visible="false" />
              <asp:Image ID="Photo" runat="server" AlternateText="" CssClass="thumb" />
              <span class="cell main"><asp:Label ID="FirstName" runat="server" /></span>
              <span class="cell main"><asp:Label ID="LastName" runat="server" /></span>
              <asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="View" ToolTip="View" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" />
            </div>
          </rc:ApplicationsTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </ItemTemplate>
    </asp:Repeater>
    <uc:InfinitePaginationMobile ID="Pagination" runat="server" />
  </rc:ApplicationsTableControl>
</asp:Content>
