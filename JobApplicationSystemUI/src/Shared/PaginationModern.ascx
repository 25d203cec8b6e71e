<%@ Control AutoEventWireup="false" Inherits="JobApplicationSystem.UI.PaginationModern" %>
<div class="pagination">
  <asp:ImageButton ID="_FirstPage" runat="server" ImageUrl="~/Images/MobileButtonFirstPage.png" AlternateText="First" ToolTip="First page" CausesValidation="false" />
  <asp:ImageButton ID="_PreviousPage" runat="server" ImageUrl="~/Images/MobileButtonPreviousPage.png" AlternateText="Previous" ToolTip="Previous page" CausesValidation="false" />
  <asp:TextBox ID="_CurrentPage" runat="server" Columns="3" CssClass="currentpage" />
  <asp:ImageButton ID="_NextPage" runat="server" ImageUrl="~/Images/MobileButtonNextPage.png" AlternateText="Next" ToolTip="Next page" CausesValidation="false" />
  <asp:ImageButton ID="_LastPage" runat="server" ImageUrl="~/Images/MobileButtonLastPage.png" AlternateText="Last" ToolTip="Last page" CausesValidation="false" />
  <asp:TextBox ID="_PageSize" runat="server" Text="10" Columns="3" CssClass="pagesize" />
  <asp:LinkButton ID="_PageSizeButton" runat="server" Text="Page size" CausesValidation="false" />
</div>
