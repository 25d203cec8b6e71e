<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.FooterMobile" %>
<div class="footer">
  <asp:Literal ID="_CopyrightMobile" runat="server" Text="Job Application System" />
</div>
