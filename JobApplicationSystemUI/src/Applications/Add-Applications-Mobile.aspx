<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Add_Applications_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Applications_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ID="PageContentArea" ContentPlaceHolderID="PageContent" runat="server">
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Add Application" /></h1>
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <rc:ApplicationsRecordControl ID="ApplicationsRecordControl" runat="server">
      <h2><asp:Literal ID="Title" runat="server" Text="Add Application" /></h2>
      <table class="record">
        <tr><th><asp:Literal ID="FirstNameLabel" runat="server" Text="First Name" /></th><td><asp:TextBox ID="FirstName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="LastNameLabel" runat="server" Text="Last Name" /></th><td><asp:TextBox ID="LastName" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AddressLabel" runat="server" Text="Address" /></th><td><asp:TextBox ID="Address" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="CityLabel" runat="server" Text="City" /></th><td><asp:TextBox ID="City" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="StateLabel" runat="server" Text="State" /></th><td><asp:DropDownList ID="State" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="ZIPLabel" runat="server" Text="ZIP" /></th><td><asp:TextBox ID="ZIP" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="EmailAddressLabel" runat="server" Text="Email Address" /></th><td><asp:TextBox ID="EmailAddress" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="HomePhoneLabel" runat="server" Text="Home Phone" /></th><td><asp:TextBox ID="HomePhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="WorkPhoneLabel" runat="server" Text="Work Phone" /></th><td><asp:TextBox ID="WorkPhone" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="SSNLabel" runat="server" Text="SSN" /></th><td><asp:TextBox ID="SSN" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="ImageLabel" runat="server" Text="Image" /></th><td><asp:TextBox ID="Image" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="AvaliableToStartLabel" runat="server" Text="Available To Start" /></th><td><asp:TextBox ID="AvaliableToStart" runat="server" /></td></tr>
        <tr><th><asp:Literal ID="JobOpeningIDLabel" runat="server" Text="Job Opening" /></th><td><asp:DropDownList ID="JobOpeningID" runat="server" /></td></tr>
      </table>
    <div class="buttons">
      <asp:ImageButton ID="SaveButton" runat="server" AlternateText="Save" ToolTip="Save" CausesValidation="false" ImageUrl="~/Shared/Images/Save.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" ImageUrl="~/Shared/Images/Cancel.png" />
    </div>
  </rc:ApplicationsRecordControl>
</asp:Content>
