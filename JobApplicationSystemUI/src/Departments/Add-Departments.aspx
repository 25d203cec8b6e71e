<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Departments" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:DepartmentsRecordControl ID="DepartmentsRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add Department" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="NameLabel" runat="server" Text="Name" /></th><td><asp:TextBox ID="Name" runat="server" MaxLength="50" /></td></tr>
      <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:FileUpload ID="Photo" runat="server" /></td></tr>
    </table>
    <rc:JobOpeningsTableControl ID="JobOpeningsTableControl" runat="server">
      <h2>Job Openings</h2>
      <div class="toolbar">
        <asp:ImageButton ID="AddButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add a job opening" CausesValidation="false" />
        <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected job openings" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th><asp:CheckBox ID="ToggleAll1" runat="server" /></th><th></th><th>Job Position</th><th>Open Date</th><th>Expiration Date</th><th>Description</th></tr>
        <asp:Repeater ID="JobOpeningsTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:JobOpeningsTableControlRow ID="JobOpeningsTableControlRow" runat="server">
              <tr>
                <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
                <td><asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td><asp:Literal ID="JobPositionLabel" runat="server" Visible="false" Text="Job Position" /><BaseClasses:QuickSelector ID="JobPosition" runat="server" /></td>
                <td><asp:Literal ID="OpenDateLabel" runat="server" Visible="false" Text="Open Date" /><asp:TextBox ID="OpenDate" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="ExpirationDateLabel" runat="server" Visible="false" Text="Expiration Date" /><asp:TextBox ID="ExpirationDate" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="DescriptionLabel" runat="server" Visible="false" Text="Description" /><asp:TextBox ID="Description" runat="server" TextMode="MultiLine" Rows="2" /></td>
              </tr>
            </rc:JobOpeningsTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:JobOpeningsTableControl>
  </rc:DepartmentsRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
