<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmHeader" %>
<html>
<head><title>CAMS</title><link rel="stylesheet" href="cams.css"></head>
<body class="HEADER">
<form id="frmHeader" method="post" runat="server">
<table width="100%" cellpadding="2">
  <tr><td><asp:Image id="imgLogo" runat="server" /></td>
      <td align="right"><asp:Label id="lblUserName" runat="server" CssClass="PAGE_CONTROL_TEXT" /></td></tr>
  <tr><td colspan="2"><asp:Image id="imgHome" runat="server" /> <asp:Label id="lblPath" runat="server" CssClass="PAGE_CONTROL_TEXT" /></td></tr>
</table>
</form>
</body>
</html>
