<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_JobOpenings" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:JobOpeningsRecordControl ID="JobOpeningsRecordControl" runat="server">
    <asp:Panel ID="JobOpeningsRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Job Opening" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="JobPositionLabel" runat="server" Text="Job Position" /></th><td><asp:LinkButton ID="JobPosition" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="DepartmentIDLabel" runat="server" Text="Department" /></th><td><asp:LinkButton ID="DepartmentID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="OpenDateLabel" runat="server" Text="Open Date" /></th><td class="OpenDate"><asp:Literal ID="OpenDate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="ExpirationDateLabel" runat="server" Text="Expiration Date" /></th><td class="ExpirationDate"><asp:Literal ID="ExpirationDate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></th><td class="Description"><asp:Literal ID="Description" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
      <h2>Applications</h2>
      <input type="hidden" id="ApplicationsTableControl_PostbackTracker" runat="server" />
      <div class="toolbar">
        <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New application" CausesValidation="false" />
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
        <tr><th></th><th>First Name</th><th>Last Name</th><th>Address</th><th>City</th><th>State</th><th>ZIP</th><th>Email</th><th>Home Phone</th><th>Work Phone</th><th>SSN</th><th>Available</th><th>Photo</th></tr>
        <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
              <tr>
                <td><asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                  <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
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
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:ApplicationsTableControl>
  </rc:JobOpeningsRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
