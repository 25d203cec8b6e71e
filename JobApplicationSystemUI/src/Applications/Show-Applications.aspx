<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Applications" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsRecordControl ID="ApplicationsRecordControl" runat="server">
    <asp:Panel ID="ApplicationsRecordControlPanel" runat="server">
      <h1><asp:Literal ID="Title" runat="server" Text="Application" />
        <asp:ImageButton ID="DialogEditButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" /></h1>
      <table class="record">
        <tr><th><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></th><td class="FirstName"><asp:Literal ID="FirstName" runat="server" /></td></tr>
        <tr><th>Address</th><td class="Address"><asp:Literal ID="AddressLabel" runat="server" Visible="false" Text="Address" /><asp:Literal ID="Address" runat="server" /></td></tr>
        <tr><th>City</th><td class="City"><asp:Literal ID="City" runat="server" /></td></tr>
        <tr><th>State</th><td class="State"><asp:Literal ID="State" runat="server" /></td></tr>
        <tr><th>ZIP</th><td class="ZIP"><asp:Literal ID="ZIP" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th><td class="HomePhone"><asp:Literal ID="HomePhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="WorkPhoneLabel" runat="server" Text="Work Phone" /></th><td class="WorkPhone"><asp:Literal ID="WorkPhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></th><td class="EmailAddress"><asp:Literal ID="EmailAddress" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SSNLabel" runat="server" Text="SSN" /></th><td class="SSN"><asp:Literal ID="SSN" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AvaliableToStartLabel" runat="server" Text="Available To Start" /></th><td class="AvaliableToStart"><asp:Literal ID="AvaliableToStart" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobOpeningIDLabel" runat="server" Text="Job Opening" /></th><td class="JobOpeningID"><asp:Literal ID="JobOpeningID" runat="server" /></td></tr>
        <tr><th>Photo</th><td><asp:Image ID="Photo" runat="server" AlternateText="" /></td></tr>
        <tr><th>Map</th><td><asp:Literal ID="GoogleMap" runat="server" /></td></tr>
      </table>
    </asp:Panel>
    <rc:EducationTableControl ID="EducationTableControl" runat="server">
      <h2>Education</h2>
      <input type="hidden" id="EducationTableControl_PostbackTracker" runat="server" />
      <div class="toolbar">
        <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New school" CausesValidation="false" />
        <asp:ImageButton ID="ExcelButton" runat="server" ImageUrl="~/Shared/Images/Excel.png" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
        <asp:ImageButton ID="PDFButton" runat="server" ImageUrl="~/Shared/Images/PDF.png" AlternateText="PDF" ToolTip="Export to PDF" CausesValidation="false" />
        <asp:ImageButton ID="WordButton" runat="server" ImageUrl="~/Shared/Images/Word.png" AlternateText="Word" ToolTip="Export to Word" CausesValidation="false" />
        <asp:ImageButton ID="ImportButton" runat="server" ImageUrl="~/Shared/Images/Import.png" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th></th><th>School Name</th><th>School Location</th><th>Attended From</th><th>Attended To</th><th>Major</th><th>Minor</th><th>Credit Hours</th><th>Graduate</th></tr>
        <asp:Repeater ID="EducationTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:EducationTableControlRow ID="EducationTableControlRow" runat="server">
              <tr>
                <td><asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                  <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td class="SchoolName"><asp:Literal ID="SchoolName" runat="server" /></td><asp:Literal ID="SchoolNameLabel" runat="server" Visible="false" Text="School Name" />
                <td class="SchoolLocation"><asp:Literal ID="SchoolLocation" runat="server" /></td><asp:Literal ID="SchoolLocationLabel" runat="server" Visible="false" Text="School Location" />
                <td class="AttendedFrom"><asp:Literal ID="AttendedFrom" runat="server" /></td><asp:Literal ID="AttendedFromLabel" runat="server" Visible="false" Text="Attended From" />
                <td class="AttendedTo"><asp:Literal ID="AttendedTo" runat="server" /></td><asp:Literal ID="AttendedToLabel" runat="server" Visible="false" Text="Attended To" />
                <td class="Major"><asp:Literal ID="Major" runat="server" /></td><asp:Literal ID="MajorLabel" runat="server" Visible="false" Text="Major" />
                <td class="Minor"><asp:Literal ID="Minor" runat="server" /></td><asp:Literal ID="MinorLabel" runat="server" Visible="false" Text="Minor" />
                <td class="CreditHoursCompleted"><asp:Literal ID="CreditHoursCompleted" runat="server" /></td><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Visible="false" Text="Credit Hours" />
                <td class="Graduate"><asp:Literal ID="Graduate" runat="server" /></td><asp:Literal ID="GraduateLabel" runat="server" Visible="false" Text="Graduate" />
              </tr>
            </rc:EducationTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:EducationTableControl>
    <rc:EmploymentHistoryTableControl ID="EmploymentHistoryTableControl" runat="server">
      <h2>Employment History</h2>
      <input type="hidden" id="EmploymentHistoryTableControl_PostbackTracker" runat="server" />
      <div class="toolbar">
        <asp:ImageButton ID="NewButton1" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New employer" CausesValidation="false" />
      </div>
      <table class="list">
        <tr><th></th><th>Employer Name</th><th>Employer Location</th><th>Job Title</th><th>Date Started</th><th>Date Left</th></tr>
        <asp:Repeater ID="EmploymentHistoryTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:EmploymentHistoryTableControlRow ID="EmploymentHistoryTableControlRow" runat="server">
              <tr>
                <td><asp:ImageButton ID="EditRowButton1" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                  <asp:ImageButton ID="DeleteRowButton1" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td class="EmployerName"><asp:Literal ID="EmployerName" runat="server" /></td><asp:Literal ID="EmployerNameLabel" runat="server" Visible="false" Text="Employer Name" />
                <td class="EmployerLocation"><asp:Literal ID="EmployerLocation" runat="server" /></td><asp:Literal ID="EmployerLocationLabel" runat="server" Visible="false" Text="Employer Location" />
                <td class="JobTitle"><asp:Literal ID="JobTitle" runat="server" /></td><asp:Literal ID="JobTitleLabel" runat="server" Visible="false" Text="Job Title" />
                <td class="DateStarted"><asp:Literal ID="DateStarted" runat="server" /></td><asp:Literal ID="DateStartedLabel" runat="server" Visible="false" Text="Date Started" />
                <td class="DateLeft"><asp:Literal ID="DateLeft" runat="server" /></td><asp:Literal ID="DateLeftLabel" runat="server" Visible="false" Text="Date Left" />
              </tr>
            </rc:EmploymentHistoryTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination1" runat="server" />
    </rc:EmploymentHistoryTableControl>
  </rc:ApplicationsRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="EditButton" runat="server" Button-Text="Edit" Button-CausesValidation="false" />
    <uc:ThemeButton ID="BackButton" runat="server" Button-Text="Back" Button-CausesValidation="false" />
  </div>
</asp:Content>
