<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Applications" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsRecordControl ID="ApplicationsRecordControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Add Application" /></h1>
    <table class="record">
      <tr><th><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></th><td><asp:TextBox ID="FirstName" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" /></th><td><asp:TextBox ID="LastName" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th><td><asp:TextBox ID="Address" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="CityLabel" runat="server" Text="City" /></th><td><asp:TextBox ID="City" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="StateLabel" runat="server" Text="State" /></th><td><asp:DropDownList ID="State" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="ZIPLabel" runat="server" Text="ZIP" /></th><td><asp:TextBox ID="ZIP" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th><td><asp:TextBox ID="HomePhone" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="WorkPhoneLabel" runat="server" Text="Work Phone" /></th><td><asp:TextBox ID="WorkPhone" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></th><td><asp:TextBox ID="EmailAddress" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="SSNLabel" runat="server" Text="SSN" /></th><td><asp:TextBox ID="SSN" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="AvaliableToStartLabel" runat="server" Text="Available To Start" /></th><td><asp:TextBox ID="AvaliableToStart" runat="server" Columns="10" /></td></tr>
      <tr><th><asp:Literal ID="JobOpeningIDLabel" runat="server" Text="Job Opening" /></th><td><BaseClasses:QuickSelector ID="JobOpeningID" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:FileUpload ID="Photo" runat="server" /></td></tr>
    </table>
    <rc:EducationTableControl ID="EducationTableControl" runat="server">
      <h2>Education</h2>
      <div class="toolbar">
        <asp:ImageButton ID="AddButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add a school" CausesValidation="false" />
        <asp:ImageButton ID="DeleteButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected schools" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions1Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters1Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel1" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort1" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th><asp:CheckBox ID="ToggleAll1" runat="server" /></th><th></th><th>School Name</th><th>School Location</th><th>Attended From</th><th>Attended To</th><th>Major</th><th>Minor</th><th>Credit Hours</th><th>Graduate</th></tr>
        <asp:Repeater ID="EducationTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:EducationTableControlRow ID="EducationTableControlRow" runat="server">
              <tr>
                <td><asp:CheckBox ID="SelectRow1" runat="server" /></td>
                <td><asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td><asp:Literal ID="SchoolNameLabel" runat="server" Visible="false" Text="School Name" /><asp:TextBox ID="SchoolName" runat="server" /></td>
                <td><asp:Literal ID="SchoolLocationLabel" runat="server" Visible="false" Text="School Location" /><asp:TextBox ID="SchoolLocation" runat="server" /></td>
                <td><asp:Literal ID="AttendedFromLabel" runat="server" Visible="false" Text="Attended From" /><asp:TextBox ID="AttendedFrom" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="AttendedToLabel" runat="server" Visible="false" Text="Attended To" /><asp:TextBox ID="AttendedTo" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="MajorLabel" runat="server" Visible="false" Text="Major" /><asp:TextBox ID="Major" runat="server" /></td>
                <td><asp:Literal ID="MinorLabel" runat="server" Visible="false" Text="Minor" /><asp:TextBox ID="Minor" runat="server" /></td>
                <td><asp:Literal ID="CreditHoursCompletedLabel" runat="server" Visible="false" Text="Credit Hours" /><asp:TextBox ID="CreditHoursCompleted" runat="server" Columns="5" /></td>
                <td><asp:Literal ID="GraduateLabel" runat="server" Visible="false" Text="Graduate" /><asp:TextBox ID="Graduate" runat="server" Columns="5" /></td>
              </tr>
            </rc:EducationTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination" runat="server" />
    </rc:EducationTableControl>
    <rc:EmploymentHistoryTableControl ID="EmploymentHistoryTableControl" runat="server">
      <h2>Employment History</h2>
      <div class="toolbar">
        <asp:ImageButton ID="AddButton1" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="Add" ToolTip="Add an employer" CausesValidation="false" />
        <asp:ImageButton ID="DeleteButton1" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete the selected employers" CausesValidation="false" />
        <uc:ThemeButtonWithArrow ID="Actions2Button" runat="server" Button-Text="Actions" />
        <uc:ThemeButtonWithArrow ID="Filters2Button" runat="server" Button-Text="Filters" />
        <asp:Label ID="SortByLabel2" runat="server" Text="Sort by" />
        <asp:DropDownList ID="OrderSort2" runat="server" AutoPostBack="true" />
      </div>
      <table class="list">
        <tr><th><asp:CheckBox ID="ToggleAll2" runat="server" /></th><th></th><th>Employer Name</th><th>Employer Location</th><th>Job Title</th><th>Date Started</th><th>Date Left</th></tr>
        <asp:Repeater ID="EmploymentHistoryTableControlRepeater" runat="server">
          <ItemTemplate>
            <rc:EmploymentHistoryTableControlRow ID="EmploymentHistoryTableControlRow" runat="server">
              <tr>
                <td><asp:CheckBox ID="SelectRow2" runat="server" /></td>
                <td><asp:ImageButton ID="DeleteRowButton1" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" /></td>
                <td><asp:Literal ID="EmployerNameLabel" runat="server" Visible="false" Text="Employer Name" /><asp:TextBox ID="EmployerName" runat="server" /></td>
                <td><asp:Literal ID="EmployerLocationLabel" runat="server" Visible="false" Text="Employer Location" /><asp:TextBox ID="EmployerLocation" runat="server" /></td>
                <td><asp:Literal ID="JobTitleLabel" runat="server" Visible="false" Text="Job Title" /><asp:TextBox ID="JobTitle" runat="server" /></td>
                <td><asp:Literal ID="DateStartedLabel" runat="server" Visible="false" Text="Date Started" /><asp:TextBox ID="DateStarted" runat="server" Columns="10" /></td>
                <td><asp:Literal ID="DateLeftLabel" runat="server" Visible="false" Text="Date Left" /><asp:TextBox ID="DateLeft" runat="server" Columns="10" /></td>
              </tr>
            </rc:EmploymentHistoryTableControlRow>
          </ItemTemplate>
        </asp:Repeater>
      </table>
      <uc:PaginationModern ID="Pagination1" runat="server" />
    </rc:EmploymentHistoryTableControl>
  </rc:ApplicationsRecordControl>
  <div class="buttons">
    <uc:ThemeButton ID="SaveButton" runat="server" Button-Text="Save" />
    <uc:ThemeButton ID="SaveAndNewButton" runat="server" Button-Text="Save &amp; New" />
    <uc:ThemeButton ID="CancelButton" runat="server" Button-Text="Cancel" Button-CausesValidation="false" />
  </div>
</asp:Content>
