<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Footer" %>
<div class="footer">
  <asp:Literal ID="_Copyright" runat="server" Text="Job Application System" />
</div>
