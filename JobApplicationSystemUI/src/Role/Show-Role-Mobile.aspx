<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Role_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="PaginationMobile" Src="~/Shared/PaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Role_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="Role" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:RoleRecordControl ID="RoleRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Back.png" AlternateText="Back" ToolTip="Back" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="Role" /></h2>
    <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit this role" CausesValidation="false" />
    <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete this role" CausesValidation="false" />
  </div>
  <asp:Panel ID="RoleRecordControlPanel" runat="server" CssClass="record">
    <div class="field"><span class="field-label"><asp:Literal ID="RoleNameLabel" runat="server" Text="Role Name" /></span> <span class="field-value"><asp:Literal ID="RoleName" runat="server" /></span></div>
  </asp:Panel>
</rc:RoleRecordControl>
<rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
  <h3>User Roles</h3>
  <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
    <ItemTemplate>
      <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
        <div class="row">
          <asp:CheckBox ID="SelectRow1" runat="server" Visible="false" />
          <asp:Label ID="UserId0" runat="server" CssClass="row-title" />
          <asp:ImageButton ID="ViewRowButton" runat="server" ImageUrl="~/Shared/Images/Show.png" AlternateText="View" ToolTip="Show this user role" CausesValidation="false" />
        </div>
      </rc:UserRoleTableControlRow>
    </ItemTemplate>
  </asp:Repeater>
  <uc:PaginationMobile ID="Pagination" runat="server" />
</rc:UserRoleTableControl>
</asp:Content>
