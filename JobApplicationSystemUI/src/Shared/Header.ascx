<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Header" %>
<div class="header">
  <asp:HyperLink ID="_SkipNavigationLinks" runat="server" NavigateUrl="#StartOfPageContent" Text="Skip navigation" />
  <asp:Image ID="_Logo" runat="server" ImageUrl="~/Images/logo.png" AlternateText="" CssClass="logo" />
  <span class="appname">Job Application System</span>
  <div class="signin">
    <asp:Label ID="_UserStatusLbl" runat="server" CssClass="userstatus" />
    <asp:LinkButton ID="_SignIn" runat="server" CssClass="button" CausesValidation="false" />
  </div>
  <div class="settings">
    <asp:ImageButton ID="_HeaderSettings" runat="server" ImageUrl="~/Images/settings.png" AlternateText="Settings" CausesValidation="false" />
    <asp:DropDownList ID="ThemeSelector" runat="server">
      <asp:ListItem Value="Desktop" Text="Desktop" />
    </asp:DropDownList>
    <asp:DropDownList ID="LanguageSelector" runat="server" AutoPostBack="true">
      <asp:ListItem Value="en-US" Text="English" />
    </asp:DropDownList>
  </div>
</div>
