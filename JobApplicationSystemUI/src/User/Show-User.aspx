<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_User" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserRecordControl ID="UserRecordControl" runat="server">
    <asp:Panel ID="UserRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="User" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="UsernameLabel" runat="server" Text="Username" /></th><td class="UserName0"><asp:Literal ID="UserName0" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="FirstnameLabel" runat="server" Text="First Name" /></th><td class="Firstname"><asp:Literal ID="Firstname" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="LastnameLabel" runat="server" Text="Last Name" /></th><td class="Lastname"><asp:Literal ID="Lastname" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmailLabel" runat="server" Text="Email" /></th><td class="Email"><asp:Literal ID="Email" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="PhoneLabel" runat="server" Text="Phone" /></th><td class="Phone"><asp:Literal ID="Phone" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:UserRecordControl>
  <rc:UserRoleTableControl ID="UserRoleTableControl" runat="server">
    <h2>Roles</h2>
    <input type="hidden" id="UserRoleTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="Add a role to this user" CausesValidation="false" />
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
      <tr><th></th><th>Role</th></tr>
      <asp:Repeater ID="UserRoleTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:UserRoleTableControlRow ID="UserRoleTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td class="RoleID"><asp:LinkButton ID="RoleID" runat="server" CausesValidation="false" /></td><asp:Literal ID="RoleIDLabel" runat="server" Visible="false" Text="Role" />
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
