<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Education_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Education_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Education" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EducationRecordControl ID="EducationRecordControl" runat="server">
    <asp:Panel ID="EducationRecordControlPanel" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Education" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicationIDLabel" runat="server" Text="Application" /></th><td><asp:LinkButton ID="ApplicationID" runat="server" CausesValidation="false" /></td></tr>
        <tr><th><asp:Literal ID="SchoolNameLabel" runat="server" Text="School Name" /></th><td><asp:Literal ID="SchoolName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SchoolLocationLabel" runat="server" Text="School Location" /></th><td><asp:Literal ID="SchoolLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedFromLabel" runat="server" Text="Attended From" /></th><td><asp:Literal ID="AttendedFrom" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedToLabel" runat="server" Text="Attended To" /></th><td><asp:Literal ID="AttendedTo" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Text="Credit Hours Completed" /></th><td><asp:Literal ID="CreditHoursCompleted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="GraduateLabel" runat="server" Text="Graduate" /></th><td><asp:Literal ID="Graduate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MajorLabel" runat="server" Text="Major" /></th><td><asp:Literal ID="Major" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MinorLabel" runat="server" Text="Minor" /></th><td><asp:Literal ID="Minor" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <div class="buttons">
      <asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" ImageUrl="~/Shared/Images/Edit.png" />
      <asp:ImageButton ID="DeleteButton" runat="server" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" ImageUrl="~/Shared/Images/Delete.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Back" ToolTip="Back" CausesValidation="false" ImageUrl="~/Shared/Images/Back.png" />
    </div>
  </rc:EducationRecordControl>
</asp:Content>
