<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_User" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserRecordControl ID="UserRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add User" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="UsernameLabel" runat="server" Text="Username" /></th><td><asp:TextBox ID="UserName0" runat="server" MaxLength="25" /></td></tr>
      <tr><th><asp:Literal ID="PasswordLabel" runat="server" Text="Password" /></th><td><asp:TextBox ID="Password" runat="server" TextMode="Password" MaxLength="25" /></td></tr>
      <tr><th><asp:Literal ID="FirstnameLabel" runat="server" Text="First Name" /></th><td><asp:TextBox ID="Firstname" runat="server" MaxLength="25" /></td></tr>
      <tr><th><asp:Literal ID="LastnameLabel" runat="server" Text="Last Name" /></th><td><asp:TextBox ID="Lastname" runat="server" MaxLength="25" /></td></tr>
      <tr><th><asp:Literal ID="EmailLabel" runat="server" Text="Email" /></th><td><asp:TextBox ID="Email" runat="server" MaxLength="255" /></td></tr>
      <tr><th><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></th><td><asp:TextBox ID="Phone" runat="server" MaxLength="20" /></td></tr>
    </table>
    <rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
      <h2>Roles</h2>
      <div class="toolbar">
        <asp:ImageButton ID="AddButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add a role" CausesValidation="false" />
        <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected roles" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th><asp:CheckBox ID="ToggleAll1" runat="server" /></th><th></th><th>Role</th></tr>
        <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
              <tr>
                <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
                <td><asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td><asp:Literal ID="RoleIDLabel" runat="server" Visible="false" Text="Role" /><BaseClasses:QuickSelector ID="RoleID" runat="server" /></td>
              </tr>
            </rc:UserRoleTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:UserRoleTableControl>
  </rc:UserRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
