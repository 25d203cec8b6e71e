<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Show_Applications_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Show_Applications_Mobile" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="uc" TagName="PaginationMobile" Src="~/Shared/PaginationMobile.ascx" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Application" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsRecordControl ID="ApplicationsRecordControl" runat="server">
    <asp:Panel ID="ApplicationsRecordControlPanel" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Application" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></th><td><asp:Literal ID="FirstName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" /></th><td><asp:Literal ID="LastName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th><td><asp:Literal ID="Address" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="CityLabel" runat="server" Text="City" /></th><td><asp:Literal ID="City" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="StateLabel" runat="server" Text="State" /></th><td><asp:Literal ID="State" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="ZIPLabel" runat="server" Text="ZIP" /></th><td><asp:Literal ID="ZIP" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></th><td><asp:Literal ID="EmailAddress" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th><td><asp:Literal ID="HomePhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="WorkPhoneLabel" runat="server" Text="Work Phone" /></th><td><asp:Literal ID="WorkPhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SSNLabel" runat="server" Text="SSN" /></th><td><asp:Literal ID="SSN" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AvaliableToStartLabel" runat="server" Text="Available To Start" /></th><td><asp:Literal ID="AvaliableToStart" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobOpeningIDLabel" runat="server" Text="Job Opening" /></th><td><asp:Literal ID="JobOpeningID" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="PhotoLabel" runat="server" Text="Photo" /></th><td><asp:Image ID="Photo" runat="server" AlternateText="Photo" /></td></tr>
      </table>
    </asp:Panel>
    <div class="buttons">
      <asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" ImageUrl="~/Shared/Images/Edit.png" />
      <asp:ImageButton ID="DeleteButton" runat="server" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" ImageUrl="~/Shared/Images/Delete.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Back" ToolTip="Back" CausesValidation="false" ImageUrl="~/Shared/Images/Back.png" />
    </div>
  </rc:ApplicationsRecordControl>
  <rc:EducationTableControl ID="EducationTableControl" runat="server">
    <h2>Education</h2>
    <asp:Repeater ID="EducationTableControlRepeater" runat="server">
      <ItemTemplate>
          <rc:EducationTableControlRow ID="EducationTableControlRow" runat="server">
            <div class="row">
              <asp:CheckBox ID="SelectRow1" runat="server" Visible="false" />
              <span class="cell main"><asp:Label ID="SchoolName" runat="server" /></span>
              <span class="cell"><asp:Literal ID="SchoolLocation" runat="server" /></span>
              <span class="cell"><asp:Literal ID="AttendedFrom" runat="server" /></span>
              <asp:ImageButton ID="ViewRowButton" runat="server" AlternateText="View" ToolTip="View" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" />
            </div>
          </rc:EducationTableControlRow>
      </ItemTemplate>
    </asp:Repeater>
    <uc:PaginationMobile ID="Pagination" runat="server" />
  </rc:EducationTableControl>
  <rc:EmploymentHistoryTableControl ID="EmploymentHistoryTableControl" runat="server">
    <h2>Employment History</h2>
    <asp:Repeater ID="EmploymentHistoryTableControlRepeater" runat="server">
      <ItemTemplate>
          <rc:EmploymentHistoryTableControlRow ID="EmploymentHistoryTableControlRow" runat="server">
            <div class="row">
              <asp:CheckBox ID="SelectRow2" runat="server" Visible="false" />
              <span class="cell main"><asp:Label ID="EmployerName" runat="server" /></span>
              <span class="cell"><asp:Literal ID="EmployerLocation" runat="server" /></span>
              <span class="cell"><asp:Literal ID="DateStarted" runat="server" /></span>
              <asp:ImageButton ID="ViewRowButton1" runat="server" AlternateText="View" ToolTip="View" CausesValidation="false" ImageUrl="~/Shared/Images/Show.png" />
            </div>
          </rc:EmploymentHistoryTableControlRow>
      </ItemTemplate>
    </asp:Repeater>
    <uc:PaginationMobile ID="Pagination1" runat="server" />
  </rc:EmploymentHistoryTableControl>
</asp:Content>
