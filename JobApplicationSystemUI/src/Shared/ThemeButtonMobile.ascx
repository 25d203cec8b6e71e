<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.ThemeButtonMobile" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="button" />
