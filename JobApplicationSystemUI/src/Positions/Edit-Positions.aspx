<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_Positions" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:PositionsRecordControl ID="PositionsRecordControl" runat="server">
    <asp:Panel ID="PositionsRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title1" runat="server" Text="Edit Position" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></th><td><asp:TextBox ID="Title" runat="server" MaxLength="40" /></td></tr>
        <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:Image ID="PhotoImage" runat="server" AlternateText="" /> <asp:FileUpload ID="Photo" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:PositionsRecordControl>
  <rc:DepartmentsTableControl ID="DepartmentsTableControl" runat="server">
    <h2>Departments</h2>
    <input type="hidden" id="_AddValuesDepartmentsTableControl" runat="server" />
    <input type="hidden" id="_RemoveValuesDepartmentsTableControl" runat="server" />
    <input type="hidden" id="DepartmentsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New department" CausesValidation="false" />
      <asp:ImageButton ID="SaveButton1" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save the ticked departments" CausesValidation="false" />
      <asp:ImageButton ID="RefreshButton" runat="server" ImageUrl="~/Shared/Images/Refresh.png" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
      <asp:ImageButton ID="ResetButton" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
      <asp:Literal ID="NameLabel1" runat="server" Text="Name" />
      <BaseClasses:QuickSelector ID="NameFilter" runat="server" />
      <asp:Literal ID="ShowSelectedFilterLabel" runat="server" Text="Show" />
      <asp:DropDownList ID="ShowSelectedFilter" runat="server" AutoPostBack="true" />
      <uc:ThemeButton ID="FilterButton1" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <asp:Repeater ID="DepartmentsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:DepartmentsTableControlRow ID="DepartmentsTableControlRow" runat="server">
            <tr>
              <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
              <td class="Name"><asp:Literal ID="Name" runat="server" /></td><asp:Literal ID="NameLabel" runat="server" Visible="false" Text="Name" />
              <td><asp:Image ID="Photo1" runat="server" AlternateText="" /></td>
            </tr>
          </rc:DepartmentsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:DepartmentsTableControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
