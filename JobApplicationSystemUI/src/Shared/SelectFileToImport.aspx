<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.SelectFileToImport" MasterPageFile="~/Master Pages/Desktop.master" %>
<%-- Stand-in for the runtime library's import wizard (not to be had): see SelectFileToImport.aspx.vb. --%>
<asp:Content ContentPlaceHolderID="PageContent" runat="server">
  <h1>Import</h1>
  <p>A CSV file whose first line names columns of the table <asp:Literal ID="TableNameText" runat="server" />; each line after it adds a row.</p>
  <asp:FileUpload ID="ImportFile" runat="server" />
  <asp:Button ID="ImportButton" runat="server" Text="Import" />
  <p><asp:Label ID="ImportMessage" runat="server" /></p>
</asp:Content>
