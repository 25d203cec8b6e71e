<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Add_JobOpenings_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_JobOpenings_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Add Job Opening" /></h1>
  <rc:JobOpeningsRecordControl ID="JobOpeningsRecordControl" runat="server">
    <h2><asp:Literal ID="Title" runat="server" Text="Job Opening" /></h2>
    <table class="record">
      <tr><th><asp:Literal ID="JobPositionLabel" runat="server" Text="Job Position" /> *</th><td><asp:DropDownList ID="JobPosition" runat="server" /><asp:RequiredFieldValidator ID="JobPositionRequiredFieldValidator" runat="server" ControlToValidate="JobPosition" InitialValue="--PLEASE_SELECT--" ErrorMessage="Job Position is required." Text="*" Display="Dynamic" /></td></tr>
      <tr><th><asp:Literal ID="DepartmentIDLabel" runat="server" Text="Department" /></th><td><asp:DropDownList ID="DepartmentID" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="OpenDateLabel" runat="server" Text="Open Date" /></th><td><asp:TextBox ID="OpenDate" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="ExpirationDateLabel" runat="server" Text="Expiration Date" /></th><td><asp:TextBox ID="ExpirationDate" runat="server" /></td></tr>
      <tr><th><asp:Literal ID="DescriptionLabel" runat="server" Text="Description" /></th><td><asp:TextBox ID="Description" runat="server" TextMode="MultiLine" Rows="6" Width="95%" /></td></tr>
    </table>
    <div class="toolbar">
      <asp:ImageButton ID="SaveButton" runat="server" AlternateText="Save" ToolTip="Save" ImageUrl="~/Shared/Images/Save.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" ImageUrl="~/Shared/Images/Cancel.png" />
    </div>
  </rc:JobOpeningsRecordControl>
</asp:Content>
