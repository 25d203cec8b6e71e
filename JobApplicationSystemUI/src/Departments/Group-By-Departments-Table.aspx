<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Group_By_Departments_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:DepartmentsTableControl ID="DepartmentsTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Departments" /></h1>
    <input type="hidden" id="DepartmentsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New department" CausesValidation="false" />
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
      <asp:Literal ID="NameLabel1" runat="server" Text="Name" />
      <BaseClasses:QuickSelector ID="NameFilter" runat="server" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <asp:Repeater ID="DepartmentsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:DepartmentsTableControlRow ID="DepartmentsTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="ExpandRowButton" runat="server" ImageUrl="~/Images/icon_expandcollapserow.gif" AlternateText="Expand" ToolTip="Show or hide the positions" CausesValidation="false" />
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td class="Name"><asp:Literal ID="Name" runat="server" /></td><asp:Literal ID="NameLabel" runat="server" Visible="false" Text="Name" />
              <td><asp:Image ID="Photo" runat="server" AlternateText="" /></td>
            </tr>
            <asp:Panel ID="DepartmentsTableControlAltRow" runat="server" RenderingMode="Inline">
              <tr><td></td><td colspan="2">
                <ajax:TabContainer ID="DepartmentsTabContainer" runat="server">
                  <rc:PositionsTableControl ID="PositionsTableControl" runat="server">
                    <input type="hidden" id="_AddValuesPositionsTableControl" runat="server" />
                    <input type="hidden" id="_RemoveValuesPositionsTableControl" runat="server" />
                    <input type="hidden" id="PositionsTableControl_PostbackTracker" runat="server" />
                    <div class="toolbar">
                      <asp:ImageButton ID="NewButton1" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New position" CausesValidation="false" />
                      <asp:ImageButton ID="SaveButton" runat="server" ImageUrl="~/Shared/Images/Save.png" AlternateText="Save" ToolTip="Save the ticked positions" CausesValidation="false" />
                      <asp:ImageButton ID="RefreshButton1" runat="server" ImageUrl="~/Shared/Images/Refresh.png" AlternateText="Refresh" ToolTip="Refresh" CausesValidation="false" />
                      <asp:ImageButton ID="ResetButton1" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
                      <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
                      <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
                      <asp:TextBox ID="SearchText1" runat="server" />
                      <asp:ImageButton ID="SearchButton1" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
                      <asp:Literal ID="TitleLabel1" runat="server" Text="Title" />
                      <BaseClasses:QuickSelector ID="TitleFilter" runat="server" />
                      <asp:Literal ID="ShowSelectedFilterLabel" runat="server" Text="Show" />
                      <asp:DropDownList ID="ShowSelectedFilter" runat="server" AutoPostBack="true" />
                      <uc:ThemeButton ID="FilterButton1" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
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
                    <uc:PaginationModern ID="Pagination1" runat="server" />
                  </rc:PositionsTableControl>
                </ajax:TabContainer>
              </td></tr>
            </asp:Panel>
          </rc:DepartmentsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:DepartmentsTableControl>
</asp:Content>
