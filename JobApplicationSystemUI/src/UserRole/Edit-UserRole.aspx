<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_UserRole" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserRoleRecordControl ID="UserRoleRecordControl" runat="server">
    <asp:Panel ID="UserRoleRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Edit User Role" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="UserIDLabel" runat="server" Text="User" /></th><td><BaseClasses:QuickSelector ID="UserId0" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="RoleIDLabel" runat="server" Text="Role" /></th><td><BaseClasses:QuickSelector ID="RoleID" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:UserRoleRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
