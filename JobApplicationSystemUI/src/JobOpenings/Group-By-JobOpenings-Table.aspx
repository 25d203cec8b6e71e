<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Group_By_JobOpenings_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:JobOpeningsTableControl ID="JobOpeningsTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Job Openings" /></h1>
    <input type="hidden" id="JobOpeningsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New job opening" CausesValidation="false" />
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
      <asp:Literal ID="JobPositionLabel1" runat="server" Text="Job Position" />
      <BaseClasses:QuickSelector ID="JobPositionFilter" runat="server" />
      <asp:Literal ID="DepartmentIDLabel1" runat="server" Text="Department" />
      <BaseClasses:QuickSelector ID="DepartmentIDFilter" runat="server" />
      <asp:Literal ID="OpenDateLabel1" runat="server" Text="Open Date" />
      <asp:TextBox ID="OpenDateFromFilter" runat="server" Columns="10" /> &ndash;
      <asp:TextBox ID="OpenDateToFilter" runat="server" Columns="10" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <tr><th></th><th>Job Position</th><th>Open Date</th><th>Expiration Date</th><th>Description</th><th>Department</th></tr>
      <asp:Repeater ID="JobOpeningsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:JobOpeningsTableControlRow ID="JobOpeningsTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="ExpandRowButton" runat="server" ImageUrl="~/Images/icon_expandcollapserow.gif" AlternateText="Expand" ToolTip="Show or hide the applications" CausesValidation="false" />
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td><asp:Literal ID="JobPositionLabel" runat="server" Visible="false" Text="Job Position" /><asp:LinkButton ID="JobPosition" runat="server" CausesValidation="false" /></td>
              <td class="OpenDate"><asp:Literal ID="OpenDate" runat="server" /></td><asp:Literal ID="OpenDateLabel" runat="server" Visible="false" Text="Open Date" />
              <td class="ExpirationDate"><asp:Literal ID="ExpirationDate" runat="server" /></td><asp:Literal ID="ExpirationDateLabel" runat="server" Visible="false" Text="Expiration Date" />
              <td class="Description"><asp:Literal ID="Description" runat="server" /></td><asp:Literal ID="DescriptionLabel" runat="server" Visible="false" Text="Description" />
              <td><asp:Literal ID="DepartmentIDLabel" runat="server" Visible="false" Text="Department" /><asp:LinkButton ID="DepartmentID" runat="server" CausesValidation="false" /></td>
            </tr>
            <asp:Panel ID="JobOpeningsTableControlAltRow" runat="server" RenderingMode="Inline">
              <tr><td></td><td colspan="5">
                <ajax:TabContainer ID="JobOpeningsTabContainer" runat="server">
                  <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
                    <table class="list">
                      <tr><th>First Name</th><th>Last Name</th><th>Address</th><th>City</th><th>State</th><th>ZIP</th><th>Email</th><th>Home Phone</th><th>Work Phone</th><th>SSN</th><th>Available</th><th>Photo</th></tr>
                      <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
                        <ItemTemplate>
                          <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
                            <tr>
                              <td class="FirstName"><asp:Literal ID="FirstName" runat="server" /></td><asp:Literal ID="FirstNameLabel" runat="server" Visible="false" Text="First Name" />
                              <td class="LastName"><asp:Literal ID="LastName" runat="server" /></td><asp:Literal ID="LastNameLabel" runat="server" Visible="false" Text="Last Name" />
                              <td class="Address"><asp:Literal ID="Address" runat="server" /></td><asp:Literal ID="AddressLabel" runat="server" Visible="false" Text="Address" />
                              <td class="City"><asp:Literal ID="City" runat="server" /></td><asp:Literal ID="CityLabel" runat="server" Visible="false" Text="City" />
                              <td class="State"><asp:Literal ID="State" runat="server" /></td><asp:Literal ID="StateLabel" runat="server" Visible="false" Text="State" />
                              <td class="ZIP"><asp:Literal ID="ZIP" runat="server" /></td><asp:Literal ID="ZIPLabel" runat="server" Visible="false" Text="ZIP" />
                              <td class="EmailAddress"><asp:Literal ID="EmailAddress" runat="server" /></td><asp:Literal ID="EmailAddressLabel" runat="server" Visible="false" Text="Email" />
                              <td class="HomePhone"><asp:Literal ID="HomePhone" runat="server" /></td><asp:Literal ID="HomePhoneLabel" runat="server" Visible="false" Text="Home Phone" />
                              <td class="WorkPhone"><asp:Literal ID="WorkPhone" runat="server" /></td><asp:Literal ID="WorkPhoneLabel" runat="server" Visible="false" Text="Work Phone" />
                              <td class="SSN"><asp:Literal ID="SSN" runat="server" /></td><asp:Literal ID="SSNLabel" runat="server" Visible="false" Text="SSN" />
                              <td class="AvaliableToStart"><asp:Literal ID="AvaliableToStart" runat="server" /></td><asp:Literal ID="AvaliableToStartLabel" runat="server" Visible="false" Text="Available To Start" />
                              <td><asp:Image ID="Photo" runat="server" AlternateText="" /></td>
                            </tr>
                          </rc:ApplicationsTableControlRow>
                        </ItemTemplate>
                      </asp:Repeater>
                    </table>
                    <uc:PaginationModern ID="Pagination1" runat="server" />
                  </rc:ApplicationsTableControl>
                </ajax:TabContainer>
              </td></tr>
            </asp:Panel>
          </rc:JobOpeningsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:JobOpeningsTableControl>
</asp:Content>
