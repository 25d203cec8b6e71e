<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.HeaderMobile" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<div class="header">
  <asp:Image ID="_Logo" runat="server" ImageUrl="~/Images/logo.png" AlternateText="" CssClass="logo" />
  <span class="appname">Job Application System</span>
  <div id="dvSignIn" runat="server" class="signin">
    <asp:Label ID="_UserStatusLbl" runat="server" CssClass="userstatus" />
    <uc:ThemeButtonMobile ID="_SignIn" runat="server" />
  </div>
  <asp:Panel ID="SettingsIconMobile" runat="server" CssClass="settingsicon">
    <asp:Image ID="SettingsIconImage" runat="server" ImageUrl="~/Images/settings.png" AlternateText="Settings" />
  </asp:Panel>
  <asp:Panel ID="SettingsCollapsibleRegionMobile" runat="server" CssClass="settings">
    <asp:DropDownList ID="ThemeSelector" runat="server">
      <asp:ListItem Value="Mobile" Text="Mobile" />
    </asp:DropDownList>
    <asp:DropDownList ID="LanguageSelector" runat="server" AutoPostBack="true">
      <asp:ListItem Value="en-US" Text="English" />
    </asp:DropDownList>
  </asp:Panel>
</div>
