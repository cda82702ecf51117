<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmWorkOffline" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Work Offline</title><link rel="stylesheet" href="../cams.css"></head>
<body>
<form id="frmWorkOffline" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Work Offline</span>
  <p class="PAGE_CONTROL_TEXT">Generate a spreadsheet with your open cases, work on it offline and import it again.</p>
  <asp:Button id="btnGenerate" runat="server" Text="Generate" OnClientClick="window.open('frmPrintWorkOffline.aspx'); return false;" />
</td></tr></table>
</form>
</body>
</html>
