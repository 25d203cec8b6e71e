<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_UserRole" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserRoleRecordControl ID="UserRoleRecordControl" runat="server">
    <asp:Panel ID="UserRoleRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="User Role" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="UserIDLabel" runat="server" Text="User" /></th><td class="UserId0"><asp:LinkButton ID="UserId0" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="RoleIDLabel" runat="server" Text="Role" /></th><td class="RoleID"><asp:LinkButton ID="RoleID" runat="server" CausesValidation="false" /></td></tr>
      </table>
    </asp:Panel>
  </rc:UserRoleRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
