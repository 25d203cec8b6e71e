<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Positions_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="uc" TagName="PaginationMobile" Src="~/Shared/PaginationMobile.ascx" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Positions_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Position" /></h1>
  <rc:PositionsRecordControl ID="PositionsRecordControl" runat="server">
    <div class="toolbar">
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Back" ToolTip="Back" CausesValidation="false" ImageUrl="~/Shared/Images/Back.png" />
      <asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" ToolTip="Edit this position" CausesValidation="false" ImageUrl="~/Shared/Images/Edit.png" />
      <asp:ImageButton ID="DeleteButton" runat="server" AlternateText="Delete" ToolTip="Delete this position" CausesValidation="false" ImageUrl="~/Shared/Images/Delete.png" />
    </div>
    <h2><asp:Literal ID="Title1" runat="server" Text="Position" /></h2>
    <asp:Panel ID="PositionsRecordControlPanel" runat="server">
      <table class="record">
        <tr><th><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></th><td><asp:Literal ID="Title" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:Image ID="Photo" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:PositionsRecordControl>
  <h2>Job Openings</h2>
  <rc:JobOpeningsTableControl ID="JobOpeningsTableControl" runat="server">
    <table class="list">
      <tr><th></th><th>Department</th><th>Open Date</th><th>Expiration Date</th><th></th></tr>
      <asp:Repeater ID="JobOpeningsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:JobOpeningsTableControlRow ID="JobOpeningsTableControlRow" runat="server">
            <tr>
              <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
              <td><asp:Label ID="DepartmentID" runat="server" /></td>
              <td><asp:Literal ID="OpenDate" runat="server" /></td>
              <td><asp:Literal ID="ExpirationDate" runat="server" /></td>
              <td><asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="Show" ToolTip="Show this job opening" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" /></td>
            </tr>
          </rc:JobOpeningsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationMobile ID="Pagination" runat="server" />
  </rc:JobOpeningsTableControl>
</asp:Content>
