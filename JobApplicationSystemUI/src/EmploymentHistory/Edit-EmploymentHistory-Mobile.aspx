<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Edit_EmploymentHistory_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_EmploymentHistory_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Edit Employment History" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EmploymentHistoryRecordControl ID="EmploymentHistoryRecordControl" runat="server">
    <asp:Panel ID="EmploymentHistoryRecordControlPanel" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Edit Employment History" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicantIDLabel" runat="server" Text="Applicant" /></th><td><asp:DropDownList ID="ApplicantID" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmployerNameLabel" runat="server" Text="Employer Name" /></th><td><asp:TextBox ID="EmployerName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmployerLocationLabel" runat="server" Text="Employer Location" /></th><td><asp:TextBox ID="EmployerLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobTitleLabel" runat="server" Text="Job Title" /></th><td><asp:TextBox ID="JobTitle" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateStartedLabel" runat="server" Text="Date Started" /></th><td><asp:TextBox ID="DateStarted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateLeftLabel" runat="server" Text="Date Left" /></th><td><asp:TextBox ID="DateLeft" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <div class="buttons">
      <asp:ImageButton ID="SaveButton" runat="server" AlternateText="Save" ToolTip="Save" CausesValidation="false" ImageUrl="~/Shared/Images/Save.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" ImageUrl="~/Shared/Images/Cancel.png" />
    </div>
  </rc:EmploymentHistoryRecordControl>
</asp:Content>
