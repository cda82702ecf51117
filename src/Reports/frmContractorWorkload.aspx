<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmContractorWorkload" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Contractor Workload</title><link rel="stylesheet" href="../cams.css"></head>
<body>
<form id="frmContractorWorkload" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Contractor Workload</span><br>
  <input type="button" id="btnExport" runat="server" value="Export" onclick="window.location='frmPrintContractorWorkload.aspx'">
  <asp:Button id="btnCancel" runat="server" Text="Cancel" />
</td></tr></table>
</form>
</body>
</html>
