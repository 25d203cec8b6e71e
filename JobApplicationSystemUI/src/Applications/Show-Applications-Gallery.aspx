<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Applications_Gallery" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="InfinitePagination" Src="~/Shared/InfinitePagination.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Applications" /></h1>
    <input type="hidden" id="ApplicationsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New application" CausesValidation="false" />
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
      <asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" />
      <BaseClasses:QuickSelector ID="LastNameFilter" runat="server" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
      <ItemTemplate>
        <table class="gallery">
          <asp:Repeater ID="ApplicationsTableControlRepeater1" runat="server">
            <ItemTemplate>
              <tr>
                <asp:Repeater ID="ApplicationsTableControlCellRepeater" runat="server">
                  <ItemTemplate>
                    <td>
                      <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
                        <table>
                          <tr><td><asp:ImageButton ID="Photo" runat="server" AlternateText="" CausesValidation="false" /></td></tr>
                          <tr><td class="LastName"><asp:LinkButton ID="LastName" runat="server" CausesValidation="false" /></td></tr>
                        </table>
                      </rc:ApplicationsTableControlRow>
                    </td>
                  </ItemTemplate>
                </asp:Repeater>
              </tr>
            </ItemTemplate>
          </asp:Repeater>
        </table>
      </ItemTemplate>
    </asp:Repeater>
    <uc:InfinitePagination ID="Pagination" runat="server" />
  </rc:ApplicationsTableControl>
</asp:Content>
