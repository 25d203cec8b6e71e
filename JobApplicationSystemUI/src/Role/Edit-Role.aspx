<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_Role" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:RoleRecordControl ID="RoleRecordControl" runat="server">
    <asp:Panel ID="RoleRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Edit Role" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="RoleNameLabel" runat="server" Text="Role Name" /></th><td><asp:TextBox ID="RoleName" runat="server" MaxLength="25" /></td></tr>
      </table>
    </asp:Panel>
  </rc:RoleRecordControl>
  <rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
    <h2>Users</h2>
    <div class="toolbar">
      <asp:ImageButton ID="AddButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add a user" CausesValidation="false" />
      <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected users" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
      <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <tr><th><asp:CheckBox ID="ToggleAll1" runat="server" /></th><th></th><th>User</th></tr>
      <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
            <tr>
              <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
              <td>
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td><asp:Literal ID="UserIDLabel" runat="server" Visible="false" Text="User" /><BaseClasses:QuickSelector ID="UserId0" runat="server" /></td>
            </tr>
          </rc:UserRoleTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:UserRoleTableControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
