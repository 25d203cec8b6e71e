<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_UserRole_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_UserRole_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="User Role" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserRoleRecordControl ID="UserRoleRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Back.png" AlternateText="Back" ToolTip="Back" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User Role" /></h2>
    <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit this user role" CausesValidation="false" />
    <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete this user role" CausesValidation="false" />
  </div>
  <asp:Panel ID="UserRoleRecordControlPanel" runat="server" CssClass="record">
    <div class="field"><span class="field-label"><asp:Literal ID="UserIDLabel" runat="server" Text="User" /></span> <span class="field-value"><asp:LinkButton ID="UserId0" runat="server" CausesValidation="false" /></span></div>
    <div class="field"><span class="field-label"><asp:Literal ID="RoleIDLabel" runat="server" Text="Role" /></span> <span class="field-value"><asp:LinkButton ID="RoleID" runat="server" CausesValidation="false" /></span></div>
  </asp:Panel>
</rc:UserRoleRecordControl>
</asp:Content>
