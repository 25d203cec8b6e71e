<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Add_UserRole_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_UserRole_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="Add User Role" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserRoleRecordControl ID="UserRoleRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Cancel.png" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User Role" /></h2>
    <asp:ImageButton ID="SaveButton" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save" />
  </div>
    <div class="field">
      <label><asp:Literal ID="UserIDLabel" runat="server" Text="User" /></label>
      <asp:DropDownList ID="UserId0" runat="server" />
      <asp:RequiredFieldValidator ID="UserId0RequiredFieldValidator" runat="server" ControlToValidate="UserId0" InitialValue="--PLEASE_SELECT--" ErrorMessage="User: a value is required." Text="*" />
    </div>
    <div class="field">
      <label><asp:Literal ID="RoleIDLabel" runat="server" Text="Role" /></label>
      <asp:DropDownList ID="RoleID" runat="server" />
      <asp:RequiredFieldValidator ID="RoleIDRequiredFieldValidator" runat="server" ControlToValidate="RoleID" InitialValue="--PLEASE_SELECT--" ErrorMessage="Role: a value is required." Text="*" />
    </div>
</rc:UserRoleRecordControl>
</asp:Content>
