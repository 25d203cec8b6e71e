<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_EmploymentHistory" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EmploymentHistoryRecordControl ID="EmploymentHistoryRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add Employment History" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="ApplicantIDLabel" runat="server" Text="Applicant" /></th><td><BaseClasses:QuickSelector ID="ApplicantID" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="EmployerNameLabel" runat="server" Text="Employer Name" /></th><td><asp:TextBox ID="EmployerName" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="EmployerLocationLabel" runat="server" Text="Employer Location" /></th><td><asp:TextBox ID="EmployerLocation" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="JobTitleLabel" runat="server" Text="Job Title" /></th><td><asp:TextBox ID="JobTitle" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="DateStartedLabel" runat="server" Text="Date Started" /></th><td><asp:TextBox ID="DateStarted" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="DateLeftLabel" runat="server" Text="Date Left" /></th><td><asp:TextBox ID="DateLeft" runat="server" Columns="10" /></td></tr>
    </table>
  </rc:EmploymentHistoryRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
