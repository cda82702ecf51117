<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmMessage" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="Menu.ascx" %>
<html>
<head><title>CAMS - Message</title><link rel="stylesheet" href="cams.css"></head>
<body>
<form id="frmMessage" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <asp:Label id="lblMessage" runat="server" CssClass="PAGE_CONTROL_TEXT" /><br><br>
  <a id="lnkBack" runat="server" href="javascript:history.back();">Back</a>
  <a id="lnkReturn" runat="server" href="">Return</a>
</td></tr></table>
</form>
</body>
</html>
