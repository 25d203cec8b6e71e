<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.Add_Positions_Mobile" MasterPageFile="~/Master Pages/Mobile.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Add_Positions_Mobile" Assembly="JobApplicationSystemUI" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
  <h1><asp:Literal ID="PageTitle" runat="server" Text="Add Position" /></h1>
  <rc:PositionsRecordControl ID="PositionsRecordControl" runat="server">
    <h2><asp:Literal ID="Title1" runat="server" Text="Position" /></h2>
    <table class="record">
      <tr><th><asp:Literal ID="TitleLabel" runat="server" Text="Title" /></th><td><asp:TextBox ID="Title" runat="server" MaxLength="40" /></td></tr>
      <tr><th><asp:Literal ID="ImageLabel" runat="server" Text="Image" /></th><td><asp:TextBox ID="Image" runat="server" MaxLength="100" /></td></tr>
    </table>
    <div class="toolbar">
      <asp:ImageButton ID="SaveButton" runat="server" AlternateText="Save" ToolTip="Save" ImageUrl="~/Shared/Images/Save.png" />
      <asp:ImageButton ID="CancelButton" runat="server" AlternateText="Cancel" ToolTip="Cancel" CausesValidation="false" ImageUrl="~/Shared/Images/Cancel.png" />
    </div>
  </rc:PositionsRecordControl>
</asp:Content>
