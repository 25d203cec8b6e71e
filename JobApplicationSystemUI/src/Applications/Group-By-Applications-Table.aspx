<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Group_By_Applications_Table" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonWithArrow" Src="~/Shared/ThemeButtonWithArrow.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsTableControl ID="ApplicationsTableControl" runat="server">
    <h1><asp:Literal ID="Title" runat="server" Text="Applications" /></h1>
    <input type="hidden" id="ApplicationsTableControl_PostbackTracker" runat="server" />
    <div class="toolbar">
      <asp:ImageButton ID="NewButton" runat="server" ImageUrl="~/Shared/Images/New.png" AlternateText="New" ToolTip="New application" CausesValidation="false" />
      <asp:ImageButton ID="ExcelButton" runat="server" ImageUrl="~/Shared/Images/Excel.png" AlternateText="Excel" ToolTip="Export to Excel" CausesValidation="false" />
      <asp:ImageButton ID="PDFButton" runat="server" ImageUrl="~/Shared/Images/PDF.png" AlternateText="PDF" ToolTip="Export to PDF" CausesValidation="false" />
      <asp:ImageButton ID="WordButton" runat="server" ImageUrl="~/Shared/Images/Word.png" AlternateText="Word" ToolTip="Export to Word" CausesValidation="false" />
      <asp:ImageButton ID="ImportButton" runat="server" ImageUrl="~/Shared/Images/Import.png" AlternateText="Import" ToolTip="Import" CausesValidation="false" />
      <asp:ImageButton ID="ResetButton" runat="server" ImageUrl="~/Shared/Images/Reset.png" AlternateText="Reset" ToolTip="Reset the filters" CausesValidation="false" />
      <uc:ThemeButtonWithArrow ID="ActionsButton" runat="server" Button-Text="Actions" />
      <uc:ThemeButtonWithArrow ID="FiltersButton" runat="server" Button-Text="Filters" />
    </div>
    <div class="filters">
      <asp:TextBox ID="SearchText" runat="server" />
      <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/Shared/Images/Search.png" AlternateText="Search" ToolTip="Search" CausesValidation="false" />
      <asp:Literal ID="LastNameLabel1" runat="server" Text="Last Name" />
      <BaseClasses:QuickSelector ID="LastNameFilter" runat="server" />
      <asp:Literal ID="NameLabel" runat="server" Text="Department" />
      <BaseClasses:QuickSelector ID="NameFilter" runat="server" />
      <uc:ThemeButton ID="FilterButton" runat="server" Button-Text="Filter" Button-CausesValidation="false" />
      <asp:Label ID="SortByLabel" runat="server" Text="Sort by" />
      <asp:DropDownList ID="OrderSort" runat="server" AutoPostBack="true" />
    </div>
    <table class="list">
      <asp:Repeater ID="ApplicationsTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:ApplicationsTableControlRow ID="ApplicationsTableControlRow" runat="server">
            <tr>
              <td>
                <asp:ImageButton ID="ExpandRowButton" runat="server" ImageUrl="~/Images/icon_expandcollapserow.gif" AlternateText="Expand" ToolTip="Show or hide the education and employment history" CausesValidation="false" />
                <asp:ImageButton ID="EditRowButton" runat="server" ImageUrl="~/Shared/Images/Edit.png" AlternateText="Edit" ToolTip="Edit" CausesValidation="false" />
                <asp:ImageButton ID="DeleteRowButton" runat="server" ImageUrl="~/Shared/Images/Delete.png" AlternateText="Delete" ToolTip="Delete" CausesValidation="false" />
              </td>
              <td><asp:Image ID="Photo" runat="server" AlternateText="" /></td>
              <td class="FirstName"><asp:Literal ID="FirstName" runat="server" /></td><asp:Literal ID="FirstNameLabel" runat="server" Visible="false" Text="Name" />
              <td><asp:Literal ID="AddressLabel" runat="server" Visible="false" Text="Address" /><span class="Address"><asp:Literal ID="Address" runat="server" /></span><br />
                <asp:Literal ID="City" runat="server" />, <asp:Literal ID="State" runat="server" /> <asp:Literal ID="ZIP" runat="server" /></td>
              <td><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home" />: <asp:Literal ID="HomePhone" runat="server" /><br />
                <asp:Literal ID="WorkPhoneLabel" runat="server" Text="Work" />: <asp:Literal ID="WorkPhone" runat="server" /><br />
                <asp:Literal ID="EmailAddressLabel" runat="server" Visible="false" Text="Email" /><asp:Literal ID="EmailAddress" runat="server" /></td>
              <td><asp:Literal ID="SSNLabel" runat="server" Visible="false" Text="SSN" /><asp:Literal ID="SSN" runat="server" /></td>
              <td><asp:Literal ID="AvaliableToStartLabel" runat="server" Visible="false" Text="Available To Start" /><asp:Literal ID="AvaliableToStart" runat="server" /></td>
              <td><asp:Literal ID="JobOpeningIDLabel" runat="server" Visible="false" Text="Job Opening" /><asp:LinkButton ID="JobOpeningID" runat="server" CausesValidation="false" /></td>
              <td><asp:Literal ID="GoogleMap" runat="server" /></td>
            </tr>
            <asp:Panel ID="ApplicationsTableControlAltRow" runat="server" RenderingMode="Inline">
              <tr><td></td><td colspan="8">
                <ajax:TabContainer ID="ApplicationsTabContainer" runat="server">
                  <rc:EducationTableControl ID="EducationTableControl" runat="server">
                    <h3>Education</h3>
                    <table class="list">
                      <asp:Repeater ID="EducationTableControlRepeater" runat="server">
                        <ItemTemplate>
                          <rc:EducationTableControlRow ID="EducationTableControlRow" runat="server">
                            <tr>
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
                    <uc:PaginationModern ID="Pagination1" runat="server" />
                  </rc:EducationTableControl>
                  <rc:EmploymentHistoryTableControl ID="EmploymentHistoryTableControl" runat="server">
                    <h3>Employment History</h3>
                    <table class="list">
                      <asp:Repeater ID="EmploymentHistoryTableControlRepeater" runat="server">
                        <ItemTemplate>
                          <rc:EmploymentHistoryTableControlRow ID="EmploymentHistoryTableControlRow" runat="server">
                            <tr>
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
                    <uc:PaginationModern ID="Pagination2" runat="server" />
                  </rc:EmploymentHistoryTableControl>
                </ajax:TabContainer>
              </td></tr>
            </asp:Panel>
          </rc:ApplicationsTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
  </rc:ApplicationsTableControl>
</asp:Content>
