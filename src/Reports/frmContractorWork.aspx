<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmContractorWork" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Contractor</title><link rel="stylesheet" href="../cams.css"></head>
<body>
<form id="frmContractorWork" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Contractor</span><br>
  <asp:Button id="btnCancel" runat="server" Text="Cancel" OnClick="btnCancel_Click" />
</td></tr></table>
</form>
</body>
</html>
