<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.DesktopPage" MasterPageFile="~/Master Pages/Desktop.master" %>
<%@ Register TagPrefix="rc" Namespace="JobApplicationSystem.UI.Controls.Applications_QuickSelector" Assembly="JobApplicationSystemUI" %>
<%@ Register TagPrefix="BaseClasses" Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %>
<%@ Register TagPrefix="uc" TagName="ThemeButton" Src="~/Shared/ThemeButton.ascx" %>
<%@ Register TagPrefix="uc" TagName="PaginationModern" Src="~/Shared/PaginationModern.ascx" %>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <rc:SelectorTableControl ID="SelectorTableControl" runat="server">
    <div class="search">
      <asp:TextBox ID="Search" runat="server" CssClass="Search_Input" />
      <asp:ImageButton ID="SearchButton" runat="server" AlternateText="Search" ToolTip="Search" CausesValidation="false" ImageUrl="~/Shared/Images/Search.png" />
    </div>
    <BaseClasses:QuickSelector ID="QSSelection" runat="server" style="display:none" />
    <table class="QStable">
      <asp:Repeater ID="SelectorTableControlRepeater" runat="server">
        <ItemTemplate>
          <rc:SelectorTableControlRow ID="SelectorTableControlRow" runat="server">
            <tr runat="server"><td class="QuickSelectorItem"><asp:Literal ID="QuickSelectorItem" runat="server" /></td></tr>
          </rc:SelectorTableControlRow>
        </ItemTemplate>
      </asp:Repeater>
    </table>
    <uc:PaginationModern ID="Pagination" runat="server" />
    <div class="buttons">
      <uc:ThemeButton ID="AddButton" runat="server" Button-Text="Add" Button-CausesValidation="false" />
      <uc:ThemeButton ID="ClearButton" runat="server" Button-Text="Clear" Button-CausesValidation="false" />
      <uc:ThemeButton ID="CommitButton" runat="server" Button-Text="OK" Button-CausesValidation="false" />
    </div>
  </rc:SelectorTableControl>
</asp:Content>
