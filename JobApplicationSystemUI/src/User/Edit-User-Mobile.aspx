<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Edit_User_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_User_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
<h1 class="page-title"><asp:Literal ID="PageTitle" runat="server" Text="Edit User" /></h1>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<rc:UserRecordControl ID="UserRecordControl" runat="server">
  <div class="toolbar">
    <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/Shared/Images/Cancel.png" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" />
    <h2><asp:Literal ID="Title" runat="server" Text="User" /></h2>
    <asp:ImageButton ID="SaveButton" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save" />
  </div>
  <asp:Panel ID="UserRecordControlPanel" runat="server" CssClass="record">
    <div class="field">
      <label><asp:Literal ID="UsernameLabel" runat="server" Text="Username" /></label>
      <asp:TextBox ID="UserName0" runat="server" MaxLength="25" />
      <asp:RequiredFieldValidator ID="UserName0RequiredFieldValidator" runat="server" ControlToValidate="UserName0" ErrorMessage="Username: a value is required." Text="*" />
    </div>
    <div class="field">
      <label><asp:Literal ID="PasswordLabel" runat="server" Text="Password" /></label>
      <asp:TextBox ID="Password" runat="server" TextMode="Password" MaxLength="25" />
    </div>
    <div class="field">
      <label><asp:Literal ID="FirstnameLabel" runat="server" Text="First Name" /></label>
      <asp:TextBox ID="Firstname" runat="server" MaxLength="25" />
      <asp:RequiredFieldValidator ID="FirstnameRequiredFieldValidator" runat="server" ControlToValidate="Firstname" ErrorMessage="First Name: a value is required." Text="*" />
    </div>
    <div class="field">
      <label><asp:Literal ID="LastnameLabel" runat="server" Text="Last Name" /></label>
      <asp:TextBox ID="Lastname" runat="server" MaxLength="25" />
    </div>
    <div class="field">
      <label><asp:Literal ID="EmailLabel" runat="server" Text="Email" /></label>
      <asp:TextBox ID="Email" runat="server" MaxLength="255" />
      <asp:RequiredFieldValidator ID="EmailRequiredFieldValidator" runat="server" ControlToValidate="Email" ErrorMessage="Email: a value is required." Text="*" />
    </div>
    <div class="field">
      <label><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></label>
      <asp:TextBox ID="Phone" runat="server" MaxLength="20" />
      <asp:RequiredFieldValidator ID="PhoneRequiredFieldValidator" runat="server" ControlToValidate="Phone" ErrorMessage="Phone: a value is required." Text="*" />
    </div>
  </asp:Panel>
</rc:UserRecordControl>
</asp:Content>
