<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_User_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:UserTableControl ID="UserTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Users" /></h1>
    <input type="hidden" id="UserTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New user" CausesValidation="false" />
      <asp:ImageButton ID="ExcelButton" runat="server" ImageUrl="~/Shared/Images/Excel.png" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
      <asp:ImageButton ID="PDFButton" runat="server" ImageUrl="~/Shared/Images/PDF.png" AlternateText="PDF" ToolTip="Export to PDF" CausesValidation="false" />
      <asp:ImageButton ID="WordButton" runat="server" ImageUrl="~/Shared/Images/Word.png" AlternateText="Word" ToolTip="Export to Word" CausesValidation="false" />
      <asp:ImageButton ID="ImportButton" runat="server" ImageUrl="~/Shared/Images/Import.png" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
      <asp:ImageButton ID="ResetButton" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="ActionsButton" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="FiltersButton" runat="server" Button-Text="Filters" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
      <asp:Literal ID="LastnameLabel1" runat="server" Text="Last Name" />
      <BaseClasses:QuickSelector ID="LastnameFilter" runat="server" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <tr><th></th><th>Username</th><th>First Name</th><th>Last Name</th><th>Email</th><th>Phone</th></tr>
      <asp:Repeater ID="UserTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:UserTableControlRow ID="UserTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td class="UserName0"><asp:Literal ID="UserName0" runat="server" /></td><asp:Literal ID="UsernameLabel" runat="server" Visible="false" Text="Username" />
              <td class="Firstname"><asp:Literal ID="Firstname" runat="server" /></td><asp:Literal ID="FirstnameLabel" runat="server" Visible="false" Text="First Name" />
              <td class="Lastname"><asp:Literal ID="Lastname" runat="server" /></td><asp:Literal ID="LastnameLabel" runat="server" Visible="false" Text="Last Name" />
              <td class="Email"><asp:Literal ID="Email" runat="server" /></td><asp:Literal ID="EmailLabel" runat="server" Visible="false" Text="Email" />
              <td class="Phone"><asp:Literal ID="Phone" runat="server" /></td><asp:Literal ID="PhoneLabel" runat="server" Visible="false" Text="Phone" />
            </tr>
          </rc:UserTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:UserTableControl>
</asp:Content>
