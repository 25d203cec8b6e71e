<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_JobOpenings" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="editor" Namespace="AjaxControlToolkit.HTMLEditor" Assembly="AjaxControlToolkit" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:JobOpeningsRecordControl ID="JobOpeningsRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add Job Opening" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="JobPositionLabel" runat="server" Text="Job Position" /></th><td><BaseClasses:QuickSelector ID="JobPosition" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="DepartmentIDLabel" runat="server" Text="Department" /></th><td><BaseClasses:QuickSelector ID="DepartmentID" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="OpenDateLabel" runat="server" Text="Open Date" /></th><td><asp:TextBox ID="OpenDate" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="ExpirationDateLabel" runat="server" Text="Expiration Date" /></th><td><asp:TextBox ID="ExpirationDate" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></th><td><editor:Editor ID="Description" runat="server" /></td></tr>
    </table>
    <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
      <h2>Applications</h2>
      <div class="toolbar">
        <asp:ImageButton ID="AddButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add an application" CausesValidation="false" />
        <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected applications" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th><asp:CheckBox ID="ToggleAll1" runat="server" /></th><th></th><th>First Name</th><th>Last Name</th><th>Address</th><th>City</th><th>State</th><th>ZIP</th><th>Email</th><th>Home Phone</th><th>Work Phone</th><th>SSN</th><th>Available</th><th>Image</th><th>Photo</th></tr>
        <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
              <tr>
                <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
                <td><asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td><asp:Literal ID="FirstNameLabel" runat="server" Visible="false" Text="First Name" /><asp:TextBox ID="FirstName" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="LastNameLabel" runat="server" Visible="false" Text="Last Name" /><asp:TextBox ID="LastName" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="AddressLabel" runat="server" Visible="false" Text="Address" /><asp:TextBox ID="Address" runat="server" Columns="12" /></td>
                <td><asp:Literal ID="CityLabel" runat="server" Visible="false" Text="City" /><asp:TextBox ID="City" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="StateLabel" runat="server" Visible="false" Text="State" /><asp:DropDownList ID="State" runat="server" /></td>
                <td><asp:Literal ID="ZIPLabel" runat="server" Visible="false" Text="ZIP" /><asp:TextBox ID="ZIP" runat="server" Columns="6" /></td>
                <td><asp:Literal ID="EmailAddressLabel" runat="server" Visible="false" Text="Email" /><asp:TextBox ID="EmailAddress" runat="server" Columns="12" /></td>
                <td><asp:Literal ID="HomePhoneLabel" runat="server" Visible="false" Text="Home Phone" /><asp:TextBox ID="HomePhone" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="WorkPhoneLabel" runat="server" Visible="false" Text="Work Phone" /><asp:TextBox ID="WorkPhone" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="SSNLabel" runat="server" Visible="false" Text="SSN" /><asp:TextBox ID="SSN" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="AvaliableToStartLabel" runat="server" Visible="false" Text="Available To Start" /><asp:TextBox ID="AvaliableToStart" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="ImageLabel" runat="server" Visible="false" Text="Image" /><asp:TextBox ID="Image" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="PhotoLabel" runat="server" Visible="false" Text="Photo" /><asp:Image ID="PhotoImage" runat="server" AlternateText="" /><asp:FileUpload ID="Photo" runat="server" /></td>
              </tr>
            </rc:ApplicationsTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:ApplicationsTableControl>
  </rc:JobOpeningsRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
