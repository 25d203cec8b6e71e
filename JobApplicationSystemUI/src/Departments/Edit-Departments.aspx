<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_Departments" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:DepartmentsRecordControl ID="DepartmentsRecordControl" runat="server">
    <asp:Panel ID="DepartmentsRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Edit Department" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="NameLabel" runat="server" Text="Name" /></th><td><asp:TextBox ID="Name" runat="server" MaxLength="50" /></td></tr>
        <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:Image ID="PhotoImage" runat="server" AlternateText="" /> <asp:FileUpload ID="Photo" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:DepartmentsRecordControl>
  <rc:PositionsTableControl ID="PositionsTableControl" runat="server">
    <h2>Positions</h2>
    <input type="hidden" id="_AddValuesPositionsTableControl" runat="server" />
    <input type="hidden" id="_RemoveValuesPositionsTableControl" runat="server" />
    <input type="hidden" id="PositionsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New position" CausesValidation="false" />
      <asp:ImageButton ID="SaveButton1" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save the ticked positions" CausesValidation="false" />
      <asp:ImageButton ID="RefreshButton" runat="server" ImageUrl="~/Shared/Images/Refresh.png" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
      <asp:ImageButton ID="ResetButton" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
      <asp:Literal ID="TitleLabel1" runat="server" Text="Title" />
      <BaseClasses:QuickSelector ID="TitleFilter" runat="server" />
      <asp:Literal ID="ShowSelectedFilterLabel" runat="server" Text="Show" />
      <asp:DropDownList ID="ShowSelectedFilter" runat="server" AutoPostBack="true" />
      <uc:ThemeButton ID="FilterButton1" runat="server" Button-Text="Filter" />
      <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <asp:Repeater ID="PositionsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:PositionsTableControlRow ID="PositionsTableControlRow" runat="server">
            <tr>
              <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
              <td class="Title1"><asp:Literal ID="Title1" runat="server" /></td><asp:Literal ID="TitleLabel" runat="server" Visible="false" Text="Title" />
              <td><asp:Image ID="Photo1" runat="server" AlternateText="" /></td>
            </tr>
          </rc:PositionsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:PositionsTableControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
