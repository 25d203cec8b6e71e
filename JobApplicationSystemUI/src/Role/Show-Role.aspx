<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Role" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:RoleRecordControl ID="RoleRecordControl" runat="server">
    <asp:Panel ID="RoleRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Role" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="RoleNameLabel" runat="server" Text="Role Name" /></th><td class="RoleName"><asp:Literal ID="RoleName" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:RoleRecordControl>
  <rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
    <h2>Users</h2>
    <input type="hidden" id="UserRoleTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="Add a user to this role" CausesValidation="false" />
      <asp:ImageButton ID="ExcelButton" runat="server" ImageUrl="~/Shared/Images/Excel.png" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
      <asp:ImageButton ID="PDFButton" runat="server" ImageUrl="~/Shared/Images/PDF.png" AlternateText="PDF" ToolTip="Export to PDF" CausesValidation="false" />
      <asp:ImageButton ID="WordButton" runat="server" ImageUrl="~/Shared/Images/Word.png" AlternateText="Word" ToolTip="Export to Word" CausesValidation="false" />
      <asp:ImageButton ID="ImportButton" runat="server" ImageUrl="~/Shared/Images/Import.png" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
      <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <tr><th></th><th>User</th></tr>
      <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td class="UserId0"><asp:Literal ID="UserId0" runat="server" /></td><asp:Literal ID="UserIDLabel" runat="server" Visible="false" Text="User" />
            </tr>
          </rc:UserRoleTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:UserRoleTableControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
