<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="InfinitePagination" Src="~/Shared/InfinitePagination.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EmploymentHistoryTableControl ID="EmploymentHistoryTableControl" runat="server">
    <h1>Employment History</h1>
    <input type="hidden" id="EmploymentHistoryTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New employment" CausesValidation="false" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
    </div>
    <table class="list">
      <tr><th></th><th>Applicant</th><th>Employer Name</th><th>Employer Location</th><th>Job Title</th><th>Date Started</th><th>Date Left</th></tr>
      <asp:Repeater ID="EmploymentHistoryTableControlRepeater" runat="server">
        <ItemTemplate>
          <asp:Repeater ID="EmploymentHistoryTableControlRepeater1" runat="server">
            <ItemTemplate>
              <rc:EmploymentHistoryTableControlRow ID="EmploymentHistoryTableControlRow" runat="server">
                <tr>
                  <td><asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                    <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                  <td class="ApplicantID"><asp:LinkButton ID="ApplicantID" runat="server" CausesValidation="false" /></td><asp:Literal ID="ApplicantIDLabel" runat="server" Visible="false" Text="Applicant" />
                  <td class="EmployerName"><asp:Literal ID="EmployerName" runat="server" /></td><asp:Literal ID="EmployerNameLabel" runat="server" Visible="false" Text="Employer Name" />
                  <td class="EmployerLocation"><asp:Literal ID="EmployerLocation" runat="server" /></td><asp:Literal ID="EmployerLocationLabel" runat="server" Visible="false" Text="Employer Location" />
                  <td class="JobTitle"><asp:Literal ID="JobTitle" runat="server" /></td><asp:Literal ID="JobTitleLabel" runat="server" Visible="false" Text="Job Title" />
                  <td class="DateStarted"><asp:Literal ID="DateStarted" runat="server" /></td><asp:Literal ID="DateStartedLabel" runat="server" Visible="false" Text="Date Started" />
                  <td class="DateLeft"><asp:Literal ID="DateLeft" runat="server" /></td><asp:Literal ID="DateLeftLabel" runat="server" Visible="false" Text="Date Left" />
                </tr>
              </rc:EmploymentHistoryTableControlRow>
            </ItemTemplate>
          </asp:Repeater>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:InfinitePagination ID="Pagination" runat="server" />
  </rc:EmploymentHistoryTableControl>
</asp:Content>
