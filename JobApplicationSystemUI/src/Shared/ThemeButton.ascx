<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.ThemeButton" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="button" />
