<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.ThemeButtonWithArrow" %>
<asp:LinkButton ID="_Button" runat="server" CssClass="button" CausesValidation="false" /><asp:Image ID="_ArrowImage" runat="server" ImageUrl="~/Images/ButtonExpandArrow.png" AlternateText="" />
