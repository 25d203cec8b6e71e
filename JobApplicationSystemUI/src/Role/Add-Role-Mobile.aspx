<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Add_Role_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Role_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="Add Role" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:RoleRecordControl ID="RoleRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Cancel.png" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="Role" /></h2>
    <asp:ImageButton ID="SaveButton" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save" />
  </div>
    <div class="field">
      <label><asp:Literal ID="RoleNameLabel" runat="server" Text="Role Name" /></label>
      <asp:TextBox ID="RoleName" runat="server" MaxLength="25" />
      <asp:RequiredFieldValidator ID="RoleNameRequiredFieldValidator" runat="server" ControlToValidate="RoleName" ErrorMessage="Role Name: a value is required." Text="*" />
    </div>
</rc:RoleRecordControl>
</asp:Content>
