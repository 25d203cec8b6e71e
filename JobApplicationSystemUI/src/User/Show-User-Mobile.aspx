<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_User_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="PaginationMobile" Src="~/Shared/PaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_User_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="User" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserRecordControl ID="UserRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Back.png" AlternateText="Back" ToolTip="Back" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User" /></h2>
    <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit this user" CausesValidation="false" />
    <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete this user" CausesValidation="false" />
  </div>
  <asp:Panel ID="UserRecordControlPanel" runat="server" CssClass="record">
    <div class="field"><span class="field-label"><asp:Literal ID="UsernameLabel" runat="server" Text="Username" /></span> <span class="field-value"><asp:Literal ID="UserName0" runat="server" /></span></div>
    <div class="field"><span class="field-label"><asp:Literal ID="FirstnameLabel" runat="server" Text="First Name" /></span> <span class="field-value"><asp:Literal ID="Firstname" runat="server" /></span></div>
    <div class="field"><span class="field-label"><asp:Literal ID="LastnameLabel" runat="server" Text="Last Name" /></span> <span class="field-value"><asp:Literal ID="Lastname" runat="server" /></span></div>
    <div class="field"><span class="field-label"><asp:Literal ID="EmailLabel" runat="server" Text="Email" /></span> <span class="field-value"><asp:Literal ID="Email" runat="server" /></span></div>
    <div class="field"><span class="field-label"><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></span> <span class="field-value"><asp:Literal ID="Phone" runat="server" /></span></div>
  </asp:Panel>
</rc:UserRecordControl>
<rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
  <h3>User Roles</h3>
  <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
    <ItemTemplate>
      <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
        <div class="row">
          <asp:CheckBox ID="SelectRow1" runat="server" Visible="false" />
          <asp:Label ID="RoleID" runat="server" CssClass="row-title" />
          <asp:ImageButton ID="ViewRowButton" runat="server" ImageUrl="~/Shared/Images/Show.png" AlternateText="View" ToolTip="Show this user role" CausesValidation="false" />
        </div>
      </rc:UserRoleTableControlRow>
    </ItemTemplate>
  </asp:Repeater>
  <uc:PaginationMobile ID="Pagination" runat="server" />
</rc:UserRoleTableControl>
</asp:Content>
