<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Education" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EducationRecordControl ID="EducationRecordControl" runat="server">
    <asp:Panel ID="EducationRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Education" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicationIDLabel" runat="server" Text="Application" /></th><td class="ApplicationID"><asp:LinkButton ID="ApplicationID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="SchoolNameLabel" runat="server" Text="School Name" /></th><td class="SchoolName"><asp:Literal ID="SchoolName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SchoolLocationLabel" runat="server" Text="School Location" /></th><td class="SchoolLocation"><asp:Literal ID="SchoolLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedFromLabel" runat="server" Text="Attended From" /></th><td class="AttendedFrom"><asp:Literal ID="AttendedFrom" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedToLabel" runat="server" Text="Attended To" /></th><td class="AttendedTo"><asp:Literal ID="AttendedTo" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MajorLabel" runat="server" Text="Major" /></th><td class="Major"><asp:Literal ID="Major" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MinorLabel" runat="server" Text="Minor" /></th><td class="Minor"><asp:Literal ID="Minor" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Text="Credit Hours Completed" /></th><td class="CreditHoursCompleted"><asp:Literal ID="CreditHoursCompleted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="GraduateLabel" runat="server" Text="Graduate" /></th><td class="Graduate"><asp:Literal ID="Graduate" runat="server" /></td></tr>
      </table>
    </asp:Panel>
  </rc:EducationRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
