<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.StartMobile" %>
<%@ Register TagPrefix="uc" TagName="HeaderMobile" Src="~/Shared/HeaderMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="FooterMobile" Src="~/Shared/FooterMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="MenuMobile" Src="~/Shared/MenuMobile.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <meta name="viewport" content="width=device-width, initial-scale=1" />
  <title>Job Application System</title>
  <link href="../Shared/mobile.css" rel="stylesheet" type="text/css" />
  <script type="text/javascript" src="../Shared/scripts.js"></script>
</head>
<body>
  <form id="StartForm" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <uc:HeaderMobile ID="PageHeader" runat="server" />
    <div class="page start">
      <asp:ValidationSummary ID="ValidationSummary1" runat="server" CssClass="validation" />
      <uc:MenuMobile ID="MenuV" runat="server" />
    </div>
    <uc:FooterMobile ID="PageFooter" runat="server" />
  </form>
</body>
</html>
