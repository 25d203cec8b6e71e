<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Edit_Education_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Edit_Education_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Edit Education" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:EducationRecordControl ID="EducationRecordControl" runat="server">
    <asp:Panel ID="EducationRecordControlPanel" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Edit Education" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="ApplicationIDLabel" runat="server" Text="Application" /></th><td><asp:DropDownList ID="ApplicationID" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SchoolNameLabel" runat="server" Text="School Name" /></th><td><asp:TextBox ID="SchoolName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SchoolLocationLabel" runat="server" Text="School Location" /></th><td><asp:TextBox ID="SchoolLocation" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedFromLabel" runat="server" Text="Attended From" /></th><td><asp:TextBox ID="AttendedFrom" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AttendedToLabel" runat="server" Text="Attended To" /></th><td><asp:TextBox ID="AttendedTo" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Text="Credit Hours Completed" /></th><td><asp:TextBox ID="CreditHoursCompleted" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="GraduateLabel" runat="server" Text="Graduate" /></th><td><asp:TextBox ID="Graduate" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MajorLabel" runat="server" Text="Major" /></th><td><asp:TextBox ID="Major" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="MinorLabel" runat="server" Text="Minor" /></th><td><asp:TextBox ID="Minor" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <div class="buttons">
      <asp:ImageButton ID="SaveButton" runat="server" AlternateText="Save" ToolTip="Save" CausesValidation="false" ImageUrl="~/Shared/Images/Save.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" ImageUrl="~/Shared/Images/Cancel.png" />
    </div>
  </rc:EducationRecordControl>
</asp:Content>
