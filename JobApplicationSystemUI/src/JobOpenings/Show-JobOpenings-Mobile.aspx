<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_JobOpenings_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="PaginationMobile" Src="~/Shared/PaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_JobOpenings_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Job Opening" /></h1>
  <rc:JobOpeningsRecordControl ID="JobOpeningsRecordControl" runat="server">
    <div class="toolbar">
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Back" ToolTip="Back" CausesValidation="false" ImageUrl="~/Shared/Images/Back.png" />
      <asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" ToolTip="Edit this job opening" CausesValidation="false" ImageUrl="~/Shared/Images/Edit.png" />
      <asp:ImageButton ID="DeleteButton" runat="server" AlternateText="Delete" ToolTip="Delete this job opening" CausesValidation="false" ImageUrl="~/Shared/Images/Delete.png" />
    </div>
    <h2><asp:Literal ID="Title" runat="server" Text="Job Opening" /></h2>
    <asp:Panel ID="JobOpeningsRecordControlPanel" runat="server">
      <table class="record">
        <tr><th><asp:Literal ID="JobPositionLabel" runat="server" Text="Job Position" /></th><td><asp:Literal ID="JobPosition" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DepartmentIDLabel" runat="server" Text="Department" /></th><td><asp:LinkButton ID="DepartmentID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="OpenDateLabel" runat="server" Text="Open Date" /></th><td><asp:Literal ID="OpenDate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="ExpirationDateLabel" runat="server" Text="Expiration Date" /></th><td><asp:Literal ID="ExpirationDate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></th><td><asp:Literal ID="Description" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:JobOpeningsRecordControl>
  <h2>Applications</h2>
  <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
    <table class="list">
      <tr><th></th><th></th><th>First Name</th><th>Last Name</th><th></th></tr>
      <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
            <tr>
              <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
              <td><asp:Image ID="Photo" runat="server" /></td>
              <td><asp:Label ID="FirstName" runat="server" /></td>
              <td><asp:Label ID="LastName" runat="server" /></td>
              <td><asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="Show" ToolTip="Show this application" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" /></td>
            </tr>
          </rc:ApplicationsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationMobile ID="Pagination" runat="server" />
  </rc:ApplicationsTableControl>
</asp:Content>
