<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_EmploymentHistory" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EmploymentHistoryRecordControl ID="EmploymentHistoryRecordControl" runat="server">
    <asp:Panel ID="EmploymentHistoryRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Employment History" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicantIDLabel" runat="server" Text="Applicant" /></th><td class="ApplicantID"><asp:LinkButton ID="ApplicantID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="EmployerNameLabel" runat="server" Text="Employer Name" /></th><td class="EmployerName"><asp:Literal ID="EmployerName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmployerLocationLabel" runat="server" Text="Employer Location" /></th><td class="EmployerLocation"><asp:Literal ID="EmployerLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobTitleLabel" runat="server" Text="Job Title" /></th><td class="JobTitle"><asp:Literal ID="JobTitle" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateStartedLabel" runat="server" Text="Date Started" /></th><td class="DateStarted"><asp:Literal ID="DateStarted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="DateLeftLabel" runat="server" Text="Date Left" /></th><td class="DateLeft"><asp:Literal ID="DateLeft" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:EmploymentHistoryRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
