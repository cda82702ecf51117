<%@ Page Language="VB" AutoEventWireup="false" Inherits="CAMS.frmExportCases" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="~/Menu.ascx" %>
<html>
<head><title>CAMS - Export</title><link rel="stylesheet" href="../cams.css">
<script language="javascript">
function ValidateYear() {
  var ini = document.getElementById('txtYearIni'), end = document.getElementById('txtYearEnd');
  var src = window.event ? (window.event.srcElement || window.event.target) : ini;
  if (src == end) { if (end.value.length == 4) ini.value = end.value - 1; }
  else if (ini.value.length == 4) end.value = ini.value * 1 + 1;
}
function fnExport() {
  window.open('frmPrintExportCases.aspx?yearini=' + document.getElementById('txtYearIni').value +
    '&yearend=' + document.getElementById('txtYearEnd').value +
    '&quarter=' + document.getElementById('ddlQuarter').value +
    '&status=' + document.getElementById('ddlStatus').value +
    '&remid=' + document.getElementById('chkRemIDNumber').checked +
    '&perinfo=' + document.getElementById('chkRemPerInfo').checked);
}
</script>
</head>
<body>
<form id="frmExportCases" method="post" runat="server">
<table width="100%"><tr>
<td valign="top" width="160"><uc:Menu id="mnuCams" runat="server" /></td>
<td valign="top">
  <span class="PAGE_TITLE">Export Cases</span>
  <table>
    <tr><td class="PAGE_CONTROL_TEXT">Year</td><td><asp:TextBox id="txtYearIni" runat="server" MaxLength="4" Columns="4" /> - <asp:TextBox id="txtYearEnd" runat="server" MaxLength="4" Columns="4" /></td></tr>
    <tr><td class="PAGE_CONTROL_TEXT">Quarter</td><td><asp:DropDownList id="ddlQuarter" runat="server" /></td></tr>
    <tr><td class="PAGE_CONTROL_TEXT">Status</td><td><asp:DropDownList id="ddlStatus" runat="server" /></td></tr>
    <tr><td></td><td><asp:CheckBox id="chkRemIDNumber" runat="server" Text="Remove Case ID" /></td></tr>
    <tr><td></td><td><asp:CheckBox id="chkRemPerInfo" runat="server" Text="Remove personal information" /></td></tr>
    <tr><td></td><td><input type="button" id="btnExport" runat="server" value="Export" onclick="fnExport();"> <asp:Button id="btnCancel" runat="server" Text="Cancel" /></td></tr>
  </table>
</td></tr></table>
</form>
</body>
</html>
