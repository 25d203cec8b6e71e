<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_EmploymentHistory_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_EmploymentHistory_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Employment History" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EmploymentHistoryRecordControl ID="EmploymentHistoryRecordControl" runat="server">
    <asp:Panel ID="EmploymentHistoryRecordControlPanel" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Employment History" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicantIDLabel" runat="server" Text="Applicant" /></th><td><asp:LinkButton ID="ApplicantID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="EmployerNameLabel" runat="server" Text="Employer Name" /></th><td><asp:Literal ID="EmployerName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmployerLocationLabel" runat="server" Text="Employer Location" /></th><td><asp:Literal ID="EmployerLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobTitleLabel" runat="server" Text="Job Title" /></th><td><asp:Literal ID="JobTitle" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateStartedLabel" runat="server" Text="Date Started" /></th><td><asp:Literal ID="DateStarted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateLeftLabel" runat="server" Text="Date Left" /></th><td><asp:Literal ID="DateLeft" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <div class="buttons">
      <asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" ImageUrl="~/Shared/Images/Edit.png" />
      <asp:ImageButton ID="DeleteButton" runat="server" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" ImageUrl="~/Shared/Images/Delete.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Back" ToolTip="Back" CausesValidation="false" ImageUrl="~/Shared/Images/Back.png" />
    </div>
  </rc:EmploymentHistoryRecordControl>
</asp:Content>
