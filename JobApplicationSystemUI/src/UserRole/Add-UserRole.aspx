<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_UserRole" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserRoleRecordControl ID="UserRoleRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add User Role" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="UserIDLabel" runat="server" Text="User" /></th><td><BaseClasses:QuickSelector ID="UserId0" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="RoleIDLabel" runat="server" Text="Role" /></th><td><BaseClasses:QuickSelector ID="RoleID" runat="server" /></td></tr>
    </table>
  </rc:UserRoleRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
