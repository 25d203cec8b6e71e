<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.MenuMobile" %>
<div class="menu">
  <asp:SiteMapDataSource ID="MenuSiteMapDataSource" runat="server" ShowStartingNode="false" />
  <asp:Menu ID="MultiLevelMenu" runat="server" RenderingMode="Table" DataSourceID="MenuSiteMapDataSource" Orientation="Vertical" StaticDisplayLevels="1" MaximumDynamicDisplayLevels="0" CssClass="menulist" />
</div>
