<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmLogin" %>
<html>
<head><title>CAMS - Login</title><link rel="stylesheet" href="cams.css"></head>
<body>
<form id="frmLogin" method="post" runat="server">
<table class="LOGIN" align="center" cellpadding="4">
  <tr><td colspan="3" class="PAGE_TITLE">Case Management System</td></tr>
  <tr><td><asp:Label id="lblUser" runat="server" CssClass="PAGE_CONTROL_TEXT">User</asp:Label></td>
      <td><asp:TextBox id="txtUser" runat="server" MaxLength="20" /></td>
      <td><asp:RequiredFieldValidator id="rfvLogin" runat="server" ControlToValidate="txtUser" ErrorMessage="Enter your user" CssClass="PAGE_ERROR_MSG" Display="Dynamic" />
          <asp:Label id="lblMsgUser" runat="server" CssClass="PAGE_ERROR_MSG" /></td></tr>
  <tr><td><asp:Label id="lblPassword" runat="server" CssClass="PAGE_CONTROL_TEXT">Password</asp:Label></td>
      <td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" MaxLength="20" /></td>
      <td><asp:RequiredFieldValidator id="rfvPassword" runat="server" ControlToValidate="txtPassword" ErrorMessage="Enter your password" CssClass="PAGE_ERROR_MSG" Display="Dynamic" />
          <asp:Label id="lblMsgPassword" runat="server" CssClass="PAGE_ERROR_MSG" /></td></tr>
  <tr><td></td><td><asp:ImageButton id="btnLogon" runat="server" ImageUrl="images/btnLogon.gif" AlternateText="Log on" Width="60" Height="20" BorderWidth="1" /></td><td></td></tr>
</table>
</form>
</body>
</html>
