<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmByCaseId" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Case by ID</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function fnSearch(){ var f = document.forms[0]; f.hdEvent.value = 'search'; f.submit(); }
function fnCancel(){ var f = document.forms[0]; f.hdEvent.value = 'cancel'; f.submit(); }
</script></head>
<body>
<form id="frmByCaseId" method="post" runat="server" onsubmit="return false;">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Case by ID</span><br><br>
  Case ID <asp:TextBox id="txtCaseId" runat="server" MaxLength="10" />
  <asp:Label id="lblValCaseId" runat="server" CssClass="PAGE_ERROR_MSG" Visible="False" /><br><br>
  <input type="button" value="Search" onclick="fnSearch();">
  <input type="button" value="Cancel" onclick="fnCancel();">
  <input type="hidden" id="hdEvent" runat="server">
</td></tr></table>
</form>
</body>
</html>
