<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Menu" %>
<div class="menu">
  <asp:SiteMapDataSource ID="MenuSiteMapDataSource" runat="server" SiteMapProvider="DesktopSiteMapProvider" ShowStartingNode="false" />
  <asp:Menu ID="MultiLevelMenu" runat="server" RenderingMode="Table" DataSourceID="MenuSiteMapDataSource" Orientation="Horizontal" StaticDisplayLevels="1" MaximumDynamicDisplayLevels="0" CssClass="menulist" />
</div>
