<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Education" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EducationRecordControl ID="EducationRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add Education" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="ApplicationIDLabel" runat="server" Text="Application" /></th><td><BaseClasses:QuickSelector ID="ApplicationID" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="SchoolNameLabel" runat="server" Text="School Name" /></th><td><asp:TextBox ID="SchoolName" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="SchoolLocationLabel" runat="server" Text="School Location" /></th><td><asp:TextBox ID="SchoolLocation" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="AttendedFromLabel" runat="server" Text="Attended From" /></th><td><asp:TextBox ID="AttendedFrom" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="AttendedToLabel" runat="server" Text="Attended To" /></th><td><asp:TextBox ID="AttendedTo" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="MajorLabel" runat="server" Text="Major" /></th><td><asp:TextBox ID="Major" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="MinorLabel" runat="server" Text="Minor" /></th><td><asp:TextBox ID="Minor" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Text="Credit Hours Completed" /></th><td><asp:TextBox ID="CreditHoursCompleted" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="GraduateLabel" runat="server" Text="Graduate" /></th><td><asp:TextBox ID="Graduate" runat="server" /></td></tr>
    </table>
  </rc:EducationRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
