<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.SignInMobile" %>
<%@ Register TagPrefix="uc" TagName="ThemeButtonMobile" Src="~/Shared/ThemeButtonMobile.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <meta name="viewport" content="width=device-width, initial-scale=1" />
  <title>Sign in</title>
  <link href="../Shared/mobile.css" rel="stylesheet" type="text/css" />
  <script type="text/javascript" src="../Shared/scripts.js"></script>
</head>
<body>
  <form id="SignInForm" runat="server" defaultbutton="OKButton">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <div class="header">
      <uc:ThemeButtonMobile ID="MenuButton" runat="server" Button-Text="Menu" Button-CausesValidation="false" />
      <span class="appname"><asp:Literal ID="PageTitle" runat="server" Text="Job Application System" /></span>
    </div>
    <div class="page signin">
      <h1><asp:Literal ID="DialogTitle" runat="server" Text="Sign in" /></h1>
      <asp:ValidationSummary ID="ValidationSummary1" runat="server" CssClass="validation" />
      <p><asp:Label ID="LoginMessage" runat="server" CssClass="message" /></p>
      <div class="field">
        <asp:Label ID="UserNameLabel" runat="server" AssociatedControlID="UserName" Text="User name" />
        <asp:TextBox ID="UserName" runat="server" />
        <asp:RequiredFieldValidator ID="UserNameRequiredFieldValidator" runat="server" ControlToValidate="UserName" ErrorMessage="Enter your user name." Display="None" />
      </div>
      <div class="field">
        <asp:Label ID="PasswordLabel" runat="server" AssociatedControlID="Password" Text="Password" />
        <asp:TextBox ID="Password" runat="server" TextMode="Password" />
        <asp:Label ID="PasswordMessage" runat="server" CssClass="message" />
      </div>
      <div class="check">
        <asp:CheckBox ID="RememberUserName" runat="server" />
        <asp:Label ID="RememberUserNameLabel" runat="server" AssociatedControlID="RememberUserName" Text="Remember user name" />
      </div>
      <div class="check">
        <asp:CheckBox ID="RememberPassword" runat="server" />
        <asp:Label ID="RememberPasswordLabel" runat="server" AssociatedControlID="RememberPassword" Text="Remember password" />
      </div>
      <div class="check">
        <asp:CheckBox ID="AutomaticallySignIn" runat="server" />
        <asp:Label ID="AutomaticallySignInLabel" runat="server" AssociatedControlID="AutomaticallySignIn" Text="Sign me in automatically" />
      </div>
      <div class="buttons">
        <asp:ImageButton ID="OKButton" runat="server" ImageUrl="~/Images/MobileButtonOK.png" AlternateText="Sign in" ToolTip="Sign in" />
        <asp:LinkButton ID="EmailLinkButton" runat="server" Text="Forgot your user name or password?" CausesValidation="false" />
      </div>
    </div>
  </form>
</body>
</html>
