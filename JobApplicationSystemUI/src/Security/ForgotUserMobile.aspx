<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.ForgotUserMobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <h1>Forgot your user name or password?</h1>
  <p><asp:Label ID="Message" runat="server" CssClass="message" /></p>
  <div class="field">
    <asp:Label ID="UserNameLabel" runat="server" AssociatedControlID="UserName" Text="User name or e-mail address" />
    <asp:TextBox ID="UserName" runat="server" />
  </div>
  <div class="buttons">
    <asp:Button ID="SendButton" runat="server" Text="Send" />
  </div>
</asp:Content>
